' The report's jobs: print, preview, the period, blank fields, the selection, the lists and the balance.
Public Class ReportTests

    Private Const TwoCustomers As String =
        "INSERT INTO M_CUSTOMER VALUES ('C1', 'Alpha', '1'), ('C2', 'ベータ商事', '2');
         INSERT INTO M_DERIVERY VALUES ('C1', 'D1', '本店'), ('C1', 'D2', '倉庫'), ('C2', 'D1', '支店');
         INSERT INTO M_PRODUCT VALUES ('P1', '白菜'), ('P2', '大根');
         INSERT INTO T_SALE VALUES ('2023-04-10', 'C1', 'D1', 'P1', 10, 100, 1000, 100), ('2023-04-11', 'C1', 'D1', 'P2', 4, 50, 200, 20),
                                   ('2023-05-10', 'C1', 'D2', 'P2', 5, 200, 1000, 100), ('2023-04-20', 'C2', 'D1', 'P1', 3, 100, 300, 30);
         INSERT INTO T_DEPOSIT VALUES ('2023-04-30', 'C1', 500, 0);"

    'twelve month cells: the given values, then empty cells
    Private Function Cells(ParamArray objValues() As Object) As String
        Return String.Join(",", objValues.Concat(Enumerable.Repeat(CObj(""), 12 - objValues.Length)))
    End Function

    <Fact>
    Public Sub Print_WritesTheAllCustomerPageAndOnePagePerCustomer()
        Load(TwoCustomers)
        Dim result As KspRun = Run("0,2023,4,,,,,,,,")

        Assert.Equal(3, result.Pages.Length)
        Dim strAll As String = result.Pages(0)
        Assert.Contains("#SetValue,1,2,""月別製品売上高 ( 2023年 4月 ～ 2024年 03月 ) """, strAll)
        Assert.Contains("#PageName,""月別製品売上高__得意先計""", strAll)
        Assert.Contains("""月""," & String.Join(",", Months(4)) & ",""月次合計""", strAll)
        Assert.Contains("""金額""," & Cells(1500, 1000) & ",=SUM(RC[-12]:RC[-1]", strAll)
        Assert.Contains("Alpha" & Space(35) & "," & Cells(14, 5) & vbLf, strAll)
        Assert.Contains("ベータ商事" & Space(30) & "," & Cells(3) & vbLf, strAll)
        Assert.Contains("Alpha" & Space(35) & "," & Cells(1200, 1000) & vbLf, strAll)
        Assert.Contains("ベータ商事" & Space(30) & "," & Cells(300) & vbLf, strAll)
        Assert.Contains("#SetValue,101,1,""Alpha""", strAll)
        Assert.Contains("#SetValue,111,1,""ベータ商事""", strAll)

        Dim strC1 As String = result.Pages(1)
        Assert.Contains("#SetValue,3,2,""C1-Alpha""", strC1)
        Assert.Contains("#SetValue,6,1,""納品先合計""", strC1)
        Assert.Contains("""金額""," & Cells(1200, 1000) & ",=SUM(RC[-12]:RC[-1]", strC1)
        Assert.Contains("""入金額""," & Cells(500) & ",=SUM(RC[-12]:RC[-1]", strC1)
        Assert.Contains("本店" & Space(36) & "," & Cells(14) & vbLf, strC1)
        Assert.Contains("倉庫" & Space(36) & "," & Cells("", 5) & vbLf, strC1)
        'a 7-row block per delivery (its total) and per product
        Assert.Equal({"101,1,""本店""", "101,2,""""", "108,1,""本店""", "108,2,""白菜""", "115,1,""本店""", "115,2,""大根""",
                      "122,1,""倉庫""", "122,2,""""", "129,1,""倉庫""", "129,2,""大根"""},
                     strC1.Split(vbLf).Where(Function(s) s Like "[#]SetValue,1##,*").Select(Function(s) s.Substring(10)))
        Assert.Contains("""金額""," & Cells(1000) & ",=SUM(RC[-12]:RC[-1]" & vbLf & """累計""", strC1)

        Assert.Contains("#SetValue,3,2,""C2-ベータ商事""", result.Pages(2))
        Assert.Contains("""金額""," & Cells(300) & ",=SUM(RC[-12]:RC[-1]", result.Pages(2))
        Assert.DoesNotContain("Alpha", result.Pages(2))
    End Sub

    <Fact>
    Public Sub Preview_WritesTheReportToStandardOutputAndNoPrintFile()
        Load(TwoCustomers)
        Dim result As KspRun = Run("1,2023,4,,,,,,,,")

        Assert.Null(result.Report)
        Assert.Equal(File.ReadAllText(Path.Combine(result.Dir, "NSPR5070.dat")), result.Output)
        Assert.Equal(3, result.Pages.Length)
        Assert.Contains("#SetValue,3,2,""C2-ベータ商事""", result.Output)
    End Sub

End Class
