' The report's jobs: print, preview, the period, blank fields, the selection, the lists and the balance.
Public Class ReportTests

    ''' <summary>
    ''' C1 sells in April at D1 (P1 then P2) and in May at D2 (P2). C2 sells once in April. C1 has
    ''' one April deposit. The fifth value is the quantity, the seventh the amount.
    ''' </summary>
    Private Const TwoCustomers As String =
        "INSERT INTO M_CUSTOMER VALUES ('C1', 'Alpha', '1'), ('C2', 'ベータ商事', '2');
         INSERT INTO M_DERIVERY VALUES ('C1', 'D1', '本店'), ('C1', 'D2', '倉庫'), ('C2', 'D1', '支店');
         INSERT INTO M_PRODUCT VALUES ('P1', '白菜'), ('P2', '大根');
         INSERT INTO T_SALE VALUES ('2023-04-10', 'C1', 'D1', 'P1', 10, 100, 1000, 100), ('2023-04-11', 'C1', 'D1', 'P2', 4, 50, 200, 20),
                                   ('2023-05-10', 'C1', 'D2', 'P2', 5, 200, 1000, 100), ('2023-04-20', 'C2', 'D1', 'P1', 3, 100, 300, 30);
         INSERT INTO T_DEPOSIT VALUES ('2023-04-30', 'C1', 500, 0);"

    'twelve month cells: the given values, then empty cells
    Private Function Cells(ParamArray objValues() As Object) As String
        ' Example: Cells(14, 5) gives "14,5" followed by ten commas, twelve fields in all. More
        ' than twelve values make Repeat throw.
        Return String.Join(",", objValues.Concat(Enumerable.Repeat(CObj(""), 12 - objValues.Length)))
    End Function

    <Fact>
    Public Sub Print_WritesTheAllCustomerPageAndOnePagePerCustomer()
        Load(TwoCustomers)
        ' "0" in the first field prints, so the report is read from the .prn file. That report has
        ' the all-customer page, then one page each for C1 and C2.
        Dim result As KspRun = Run("0,2023,4,,,,,,,,")

        Assert.Equal(3, result.Pages.Length)
        Dim strAll As String = result.Pages(0)
        Assert.Contains("#SetValue,1,2,""月別製品売上高 ( 2023年 4月 ～ 2024年 03月 ) """, strAll)
        Assert.Contains("#PageName,""月別製品売上高__得意先計""", strAll)
        Assert.Contains("""月""," & String.Join(",", Months(4)) & ",""月次合計""", strAll)
        ' April 1500 = 1000 + 200 + 300 and May 1000. Each monthly row ends with a SUM over the
        ' twelve cells before it.
        Assert.Contains("""金額""," & Cells(1500, 1000) & ",=SUM(RC[-12]:RC[-1]", strAll)
        ' Names are padded to 40 Shift_JIS bytes. "Alpha" is 5 bytes plus 35 spaces; ベータ商事 is 10
        ' bytes plus 30. The first two lines are the quantity list (C1: 10 + 4 in April, 5 in
        ' May), the next two the amount list.
        Assert.Contains("Alpha" & Space(35) & "," & Cells(14, 5) & vbLf, strAll)
        Assert.Contains("ベータ商事" & Space(30) & "," & Cells(3) & vbLf, strAll)
        Assert.Contains("Alpha" & Space(35) & "," & Cells(1200, 1000) & vbLf, strAll)
        Assert.Contains("ベータ商事" & Space(30) & "," & Cells(300) & vbLf, strAll)
        ' The all-customer page places the two customer names at rows 101 and 111.
        Assert.Contains("#SetValue,101,1,""Alpha""", strAll)
        Assert.Contains("#SetValue,111,1,""ベータ商事""", strAll)

        Dim strC1 As String = result.Pages(1)
        Assert.Contains("#SetValue,3,2,""C1-Alpha""", strC1)
        Assert.Contains("#SetValue,6,1,""納品先合計""", strC1)
        ' C1 alone: April 1000 + 200, May 1000. The deposit of 500 lands in April.
        Assert.Contains("""金額""," & Cells(1200, 1000) & ",=SUM(RC[-12]:RC[-1]", strC1)
        Assert.Contains("""入金額""," & Cells(500) & ",=SUM(RC[-12]:RC[-1]", strC1)
        ' 本店 and 倉庫 are 4 bytes each, hence 36 spaces. 倉庫 has only the May quantity, so its first
        ' cell is empty.
        Assert.Contains("本店" & Space(36) & "," & Cells(14) & vbLf, strC1)
        Assert.Contains("倉庫" & Space(36) & "," & Cells("", 5) & vbLf, strC1)
        'a 7-row block per delivery (its total) and per product
        Assert.Equal({"101,1,""本店""", "101,2,""""", "108,1,""本店""", "108,2,""白菜""", "115,1,""本店""", "115,2,""大根""",
                      "122,1,""倉庫""", "122,2,""""", "129,1,""倉庫""", "129,2,""大根"""},
                     strC1.Split(vbLf).Where(Function(s) s Like "[#]SetValue,1##,*").Select(Function(s) s.Substring(10)))
        ' The last block, 倉庫 with 大根, holds only May's 1000, and 累計 follows on the next line.
        Assert.Contains("""金額""," & Cells(1000) & ",=SUM(RC[-12]:RC[-1]" & vbLf & """累計""", strC1)

        Assert.Contains("#SetValue,3,2,""C2-ベータ商事""", result.Pages(2))
        Assert.Contains("""金額""," & Cells(300) & ",=SUM(RC[-12]:RC[-1]", result.Pages(2))
        Assert.DoesNotContain("Alpha", result.Pages(2))
    End Sub

    <Fact>
    Public Sub Preview_WritesTheReportToStandardOutputAndNoPrintFile()
        Load(TwoCustomers)
        ' "1" previews. No print file is written, and the whole report file goes to standard
        ' output unchanged, so Pages falls back to Output.
        Dim result As KspRun = Run("1,2023,4,,,,,,,,")

        Assert.Null(result.Report)
        Assert.Equal(File.ReadAllText(Path.Combine(result.Dir, "NSPR5070.dat")), result.Output)
        Assert.Equal(3, result.Pages.Length)
        Assert.Contains("#SetValue,3,2,""C2-ベータ商事""", result.Output)
    End Sub

    <Fact>
    Public Sub Period_TwelveMonthsFromTheStartMonthInFiscalOrder()
        ' The sales sit on each side of the 2023 and 2024 year boundaries and the April boundary.
        Load(OneCustomer & "
              INSERT INTO T_SALE VALUES ('2022-12-31', 'C1', 'D1', 'P1', 100, 1, 100, 0), ('2023-01-01', 'C1', 'D1', 'P1', 1, 1, 1, 0),
                                        ('2023-12-31', 'C1', 'D1', 'P1', 2, 1, 2, 0), ('2024-01-01', 'C1', 'D1', 'P1', 7, 1, 7, 0),
                                        ('2024-03-31', 'C1', 'D1', 'P1', 3, 1, 3, 0), ('2024-04-01', 'C1', 'D1', 'P1', 9, 1, 9, 0);")

        Dim strJan As String = Run("0,2023,1,,,,,,,,").Pages(0)
        Assert.Contains("( 2023年 1月 ～ 2023年 12月 )", strJan)
        Assert.Contains("""月""," & String.Join(",", Months(1)) & ",""月次合計""", strJan)
        ' With start month 1, only 2023 counts: 1 in January and 2 in December. The 2022 and 2024
        ' sales fall outside.
        Assert.Contains("""数量""," & Cells(1, "", "", "", "", "", "", "", "", "", "", 2) & ",", strJan)

        Dim strApr As String = Run("0,2023,4,,,,,,,,").Pages(0)
        Assert.Contains("( 2023年 4月 ～ 2024年 03月 )", strApr)
        Assert.Contains("""月""," & String.Join(",", Months(4)) & ",""月次合計""", strApr)
        ' With start month 4, December is the ninth cell (2), January the tenth (7) and March the
        ' twelfth (3). Both 2023-01-01 and 2024-04-01 fall outside.
        Assert.Contains("""数量""," & Cells("", "", "", "", "", "", "", "", 2, 7, "", 3) & ",", strApr)
    End Sub

    <Fact>
    Public Sub BlankFields_StartTakesTheEndAndNoPeriodIsAnError()
        Load(TwoCustomers)
        ' Blank start fields (2 and 3) take the end year and month (fields 4 and 5), giving the
        ' same report as the first run.
        Assert.Equal(Run("0,2023,4,,,,,,,,").Report, Run("0,,,2023,4,,,,,,").Report)

        ' With no period at all, the query box appears and nothing is printed.
        Dim result As KspRun = Run("0,,,,,,,,,,", "NSPR5071(lselectRecords)")
        Assert.Null(result.Report)
    End Sub

    <Fact>
    Public Sub Selection_CustomerDeliveryAndGradeLeaveTheOthersOut()
        Load(TwoCustomers & "INSERT INTO M_CUSTOMER VALUES ('C3', 'Gamma', '2');
                             INSERT INTO M_DERIVERY VALUES ('C3', 'D1', '工場');
                             INSERT INTO T_SALE VALUES ('2023-06-01', 'C3', 'D1', 'P1', 8, 100, 800, 80);")

        ' Fields 6 and 7 bound the customer code.
        Dim strCustomer As String = String.Join("", Run("0,2023,4,,,C2,C3,,,,").Pages)
        Assert.DoesNotContain("Alpha", strCustomer)
        Assert.Contains("C2-ベータ商事", strCustomer)
        Assert.Contains("C3-Gamma", strCustomer)

        ' C1 limited to delivery D2 by fields 8 and 9 leaves only May's 1000. Both the
        ' all-customer page and C1's page show it.
        Dim pages() As String = Run("0,2023,4,,,C1,C1,D2,D2,,").Pages
        Assert.Equal(2, pages.Length)
        Assert.DoesNotContain("本店", String.Join("", pages))
        Assert.Contains("""金額""," & Cells("", 1000) & ",=SUM(RC[-12]:RC[-1]", pages(0))
        Assert.Contains("""金額""," & Cells("", 1000) & ",=SUM(RC[-12]:RC[-1]", pages(1))

        ' Field 10 selects grade 2: C2 (April 300) and C3 (June 800). The page name then carries
        ' "_B_".
        pages = Run("0,2023,4,,,,,,,2,").Pages
        Assert.Equal(3, pages.Length)
        Assert.Contains("#PageName,""月別製品売上高_B_得意先計""", pages(0))
        Assert.DoesNotContain("Alpha", String.Join("", pages))
        Assert.Contains("""金額""," & Cells(300, "", 800) & ",=SUM(RC[-12]:RC[-1]", pages(0))
    End Sub

    <Fact>
    Public Sub Lists_HoldTwentyFiveNamesPaddedToFortyShiftJisBytes()
        ' 21 full-width characters take 42 Shift_JIS bytes, more than the 40-byte width. Each of
        ' the 26 customers has quantity 2 and amount 20.
        Dim strLong As String = StrDup(21, "長")
        Load("INSERT INTO M_CUSTOMER SELECT 'K' || lpad(n::text, 2, '0'), CASE WHEN n = 1 THEN '" & strLong & "' ELSE '得意先' || lpad(n::text, 2, '0') END, '1'
                FROM generate_series(1, 26) n;
              INSERT INTO M_DERIVERY SELECT CD_CUSTOMER, 'D1', '本店' FROM M_CUSTOMER;
              INSERT INTO M_PRODUCT VALUES ('P1', '白菜');
              INSERT INTO T_SALE SELECT '2023-04-10', CD_CUSTOMER, 'D1', 'P1', 2, 10, 20, 2 FROM M_CUSTOMER;")
        Dim lines() As String = Run("0,2023,4,,,,,,,,").Pages(0).Split(vbLf)

        ' 48 lines = customers 02 to 25 in both the quantity and the amount list. With K01 that
        ' makes 25 names per list, and the 26th is left out.
        Assert.Equal(48, lines.Where(Function(s) s.StartsWith("得意先")).Count())
        Assert.Equal(0, lines.Where(Function(s) s.StartsWith("得意先26")).Count())
        ' The 42-byte name appears whole, with no padding before its comma.
        Assert.Contains(strLong & "," & Cells(2), lines)
        Assert.Contains(strLong & "," & Cells(20), lines)
        ' 得意先02 is 6 + 2 = 8 bytes, so it gets 32 spaces.
        Assert.Equal(2, lines.Where(Function(s) s.StartsWith("得意先02" & Space(32) & ",")).Count())
    End Sub

    <Fact>
    Public Sub Balance_FirstCellAddsEachCustomersCarriedInRowsAsTheCodeComputesIt()
        Load(OneCustomer & "
              INSERT INTO M_CUSTOMER VALUES ('C2', 'Beta', '1');
              INSERT INTO M_DERIVERY VALUES ('C2', 'D1', '支店');
              INSERT INTO T_SALE VALUES ('2023-04-10', 'C1', 'D1', 'P1', 1000, 100, 100000, 10000), ('2023-03-31', 'C1', 'D1', 'P1', 20000, 100, 2000000, 200000),
                                        ('2023-04-10', 'C2', 'D1', 'P1', 10, 100, 1000, 100), ('2023-03-31', 'C2', 'D1', 'P1', 30000, 100, 3000000, 300000);
              INSERT INTO T_DEPOSIT VALUES ('2023-04-30', 'C1', 50000, 0), ('2023-03-01', 'C1', 300000, 500);")
        Dim strAll As String = Run("0,2023,4,,,,,,,,").Pages(0)

        'C1, month 4: 100000 + 10000 + 0 - 50000; carried in: (2000000 + 200000 + 500 - 300000) / 1000
        'C2, month 4: 1000 + 100; carried in: (3000000 + 300000) / 1000; the totals block first: both
        Assert.Equal({Math.Truncate(61100 + 5200500 / 1000), Math.Truncate(60000 + 1900500 / 1000), Math.Truncate(1100 + 3300000 / 1000)},
                     strAll.Split(vbLf).Where(Function(s) s.StartsWith("""差引残高""")).Select(Function(s) CDbl(s.Split(","c)(1))))
    End Sub

End Class
