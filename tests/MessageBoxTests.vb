' The boxes: the no-data warning, and errors titled NSPR5071(<function>); the program ends after Return.
Public Class MessageBoxTests

    <Fact>
    Public Sub EmptySelection_ShowsTheWarningAndWritesNoReport()
        Load(OneCustomer & "
              INSERT INTO T_SALE VALUES ('2023-04-10', 'C1', 'D1', 'P1', 1, 1, 1, 0);")
        ' Fields 6 and 7 select customers X1 to X9, which match no row. So only the warning box
        ' titled KSP appears, and no file and no output follow.
        Dim result As KspRun = Run("0,2023,4,,,X1,X9,,,,", "KSP")

        Assert.Empty(Directory.GetFiles(result.Dir))
        Assert.Equal("", result.Output)
    End Sub

    <Fact>
    Public Sub UnreachableDatabase_ShowsTheLinitBox()
        Dim strDir As String = CopyBuild()
        Dim strConfig As String = Path.Combine(strDir, "KSP.exe.config")
        ' Nothing listens on port 1, so the connection fails in this copy only.
        File.WriteAllText(strConfig, File.ReadAllText(strConfig).Replace("Port=5432", "Port=1"))

        Dim result As KspRun = Run("0,2023,4,,,,,,,,", "NSPR5071(linit)", strDir)
        Assert.Empty(Directory.GetFiles(result.Dir))
    End Sub

    <Fact>
    Public Sub FailingQuery_ShowsTheBoxNamedAfterTheQuery()
        Dim strDir As String = CopyBuild()
        ' Without its query file, this query fails, and the box is titled after it.
        File.Delete(Path.Combine(strDir, "sql", "NSPR5071", "lselectRecords_TotalCustomer.sql"))

        Dim result As KspRun = Run("1,2023,4,,,,,,,,", "NSPR5071(lselectRecords_TotalCustomer)", strDir)
        Assert.Empty(Directory.GetFiles(result.Dir))
    End Sub

End Class
