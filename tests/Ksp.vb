' Runs KSP.exe under Mono as a user does, against the nspr database, and answers its message boxes.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Holds one run: standard output, and the fresh working directory where that run's report files
''' land.
''' </summary>
Friend Class KspRun
    Public Output As String         'standard output
    Public Dir As String            'the working directory, where the report files go

    ''' <summary>
    ''' Reads NSPR5070.prn from the run's directory, or gives Nothing when the run wrote no print
    ''' file, as happens in a preview run or when a box ends the program.
    ''' </summary>
    Public ReadOnly Property Report As String
        Get
            Dim strPrn As String = Path.Combine(Dir, "NSPR5070.prn")
            Return If(File.Exists(strPrn), File.ReadAllText(strPrn), Nothing)
        End Get
    End Property

    'the report's pages, split at #NewPage
    Public ReadOnly Property Pages As String()
        Get
            ' Falls back to standard output when there is no print file. Skip(1) drops the text
            ' before the first marker, so a report with three #NewPage lines gives three pages,
            ' and one with none gives an empty array.
            Return Split(If(Report, Output), "#NewPage").Skip(1).ToArray()
        End Get
    End Property
End Class

Friend Module Ksp
    ''' <summary>
    ''' Set once, when the module is first used.
    ''' </summary>
    Friend ReadOnly BuildDir As String = FindBuildDir()

    'customer C1 (grade 1) with delivery D1 and product P1, for the rows a test adds
    Friend Const OneCustomer As String =
        "INSERT INTO M_CUSTOMER VALUES ('C1', 'Alpha', '1');
         INSERT INTO M_DERIVERY VALUES ('C1', 'D1', '本店');
         INSERT INTO M_PRODUCT VALUES ('P1', '白菜');"

    ''' <summary>
    ''' Walks up from the test assembly's directory to the first one holding src/KSP.vbproj. TrimEnd
    ''' keeps a trailing slash from making GetDirectoryName return the same directory. If no
    ''' ancestor holds the project, the loop reaches a null directory and throws rather than looping
    ''' forever.
    ''' </summary>
    Private Function FindBuildDir() As String
        Dim strDir As String = AppContext.BaseDirectory
        Do Until File.Exists(Path.Combine(strDir, "src", "KSP.vbproj"))
            strDir = Path.GetDirectoryName(strDir.TrimEnd("/"c))
        Loop
        Return Path.Combine(strDir, "src", "bin", "Debug", "net48")
    End Function

    ''' <summary>
    ''' Each argument goes to the process separately, so SQL text with spaces, quotes and semicolons
    ''' needs no shell quoting. Any nonzero exit fails the test, with the tool's error output as the
    ''' message.
    ''' </summary>
    Private Function Exec(ByVal strFile As String, ParamArray strArgs() As String) As String
        Dim psi As New ProcessStartInfo(strFile) With {.RedirectStandardOutput = True, .RedirectStandardError = True}
        For Each strArg As String In strArgs
            psi.ArgumentList.Add(strArg)
        Next
        psi.Environment("PGPASSWORD") = "nspr"
        Using p As Process = Process.Start(psi)
            Dim strOut As String = p.StandardOutput.ReadToEnd()
            Dim strErr As String = p.StandardError.ReadToEnd()
            p.WaitForExit()
            Assert.True(p.ExitCode = 0, strFile & ": " & strErr)
            Return strOut
        End Using
    End Function

    'empties the tables and loads the test's own rows
    Friend Sub Load(ByVal strSql As String)
        ' Tests share this one database, which is why the assembly turns off parallel test runs.
        ' ON_ERROR_STOP makes a bad statement end psql with a nonzero exit, which Exec turns into
        ' a test failure. The TRUNCATE runs first so only the test's own rows are present.
        Exec("psql", "-v", "ON_ERROR_STOP=1", "-q", "-h", "localhost", "-U", "nspr", "-d", "nspr", "-c",
             "TRUNCATE T_SALE, T_DEPOSIT, M_DERIVERY, M_PRODUCT, M_CUSTOMER; " & strSql)
    End Sub

    'a copy of the build output, to run with other settings or files
    Friend Function CopyBuild() As String
        ' Copies every file of the shared build, keeping subfolders, into a new temporary
        ' directory. A test can then edit the config or delete a query file without touching the
        ' build the other tests use.
        Dim strDir As String = Directory.CreateTempSubdirectory("ksp-build").FullName
        For Each strFile As String In Directory.GetFiles(BuildDir, "*", SearchOption.AllDirectories)
            Dim strTo As String = Path.Combine(strDir, Path.GetRelativePath(BuildDir, strFile))
            Directory.CreateDirectory(Path.GetDirectoryName(strTo))
            File.Copy(strFile, strTo)
        Next
        Return strDir
    End Function

    'runs KSP.exe with its one argument; a box titled strBox must appear, and is answered with Return
    Friend Function Run(ByVal strArgs As String, Optional ByVal strBox As String = Nothing, Optional ByVal strExeDir As String = Nothing) As KspRun
        ' Each run gets its own temporary directory as its working directory, so an earlier run's
        ' .dat or .prn never shows up in a later one.
        Dim result As New KspRun With {.Dir = Directory.CreateTempSubdirectory("ksp-run").FullName}
        Dim psi As New ProcessStartInfo("mono") With {.WorkingDirectory = result.Dir, .RedirectStandardOutput = True, .RedirectStandardError = True}
        psi.ArgumentList.Add(Path.Combine(If(strExeDir, BuildDir), "KSP.exe"))
        psi.ArgumentList.Add(strArgs)
        Using p As Process = Process.Start(psi)
            Try
                ' Both streams are drained in the background, so the program cannot block on a
                ' full pipe while the test polls for a window or waits for the exit.
                Dim tskOut As Task(Of String) = p.StandardOutput.ReadToEndAsync()
                Dim tskErr As Task(Of String) = p.StandardError.ReadToEndAsync()
                If (strBox IsNot Nothing) Then
                    Dim strWindow As String = ""
                    Dim sw As Stopwatch = Stopwatch.StartNew()
                    ' Polls every 300 ms for at most 30 s, and stops early if the program has
                    ' already ended. In that case the failure message carries its error output.
                    Do While strWindow = "" AndAlso sw.Elapsed.TotalSeconds < 30 AndAlso Not p.HasExited
                        Threading.Thread.Sleep(300)
                        strWindow = WindowOf(strBox)
                    Loop
                    Assert.True(strWindow <> "", "no box titled " & strBox & If(p.HasExited, ": " & tskErr.Result, ""))
                    ' Return answers the box; the tests' boxes then let the program end.
                    Exec("xdotool", "key", "--window", strWindow, "Return")
                End If
                ' Waits at most 60 s. The Finally kills a program that is still running, so a
                ' failed assert does not leave it behind.
                Assert.True(p.WaitForExit(60000), "KSP.exe did not end")
                result.Output = tskOut.Result
            Finally
                If (Not p.HasExited) Then p.Kill()
            End Try
        End Using
        Return result
    End Function

    Private Function WindowOf(ByVal strTitle As String) As String
        Dim psi As New ProcessStartInfo("xdotool") With {.RedirectStandardOutput = True, .RedirectStandardError = True}
        ' The title is regex-escaped and anchored, so only an exact match counts: a title such as
        ' "NSPR5071(linit)" matches literally, parentheses included.
        For Each strArg As String In {"search", "--name", "^" & Text.RegularExpressions.Regex.Escape(strTitle) & "$"}
            psi.ArgumentList.Add(strArg)
        Next
        Using p As Process = Process.Start(psi)
            Dim strOut As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' xdotool's exit code is not checked here. With no match the output is empty, so the
            ' first split element is "" and Run keeps polling.
            Return strOut.Split(vbLf).First().Trim()
        End Using
    End Function

    'the month numbers in fiscal order from the start month
    Friend Function Months(ByVal intStart As Integer) As Integer()
        ' Example: start 4 gives 4..12, 1, 2, 3; for i = 9, (3 + 9) Mod 12 + 1 = 1. Start 1 gives
        ' 1..12.
        Return Enumerable.Range(0, 12).Select(Function(i) (intStart - 1 + i) Mod 12 + 1).ToArray()
    End Function
End Module
