' The boxes: the no-data warning, and errors titled NSPR5071(<function>); the program ends after Return.
Public Class MessageBoxTests

    <Fact>
    Public Sub UnreachableDatabase_ShowsTheLinitBox()
        Dim strDir As String = CopyBuild()
        Dim strConfig As String = Path.Combine(strDir, "KSP.exe.config")
        File.WriteAllText(strConfig, File.ReadAllText(strConfig).Replace("Port=5432", "Port=1"))

        Dim result As KspRun = Run("0,2023,4,,,,,,,,", "NSPR5071(linit)", strDir)
        Assert.Empty(Directory.GetFiles(result.Dir))
    End Sub

End Class
