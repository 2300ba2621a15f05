'-----------------------------------------------------------------------------
' z0report: stands in for the z0 framework's report class (the maker's
' framework cannot be had). Writes the report file <ReportDir>/<layout>.dat:
' data lines, and command lines "#Name,arg,...".
' doPrint and doPreview are a plain stand-in for Excel, which these machines
' lack: doPrint copies the report file to the print file <ReportDir>/<layout>.prn,
' doPreview writes it to standard output. No template or formula is rebuilt.
'-----------------------------------------------------------------------------
Public Class z0report

    Private MclsStr As New z0string

    '帳票初期処理（レイアウト定義の読込、帳票データを空にする）
    Public Function initReport(ByRef rPudtInfo As z0repInfo, ByVal vPstrLayout As String) As Boolean
        Dim strDef As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "layout", vPstrLayout & ".ini")
        If (File.Exists(strDef) = False) Then
            Console.Error.WriteLine("layout definition not found: " & strDef)
            Return False
        End If
        Dim strDir As String = Configuration.ConfigurationManager.AppSettings("ReportDir")
        If (strDir = "") Then
            strDir = "."
        End If
        rPudtInfo.DefFile = strDef
        rPudtInfo.DatFile = Path.Combine(strDir, vPstrLayout & ".dat")
        File.WriteAllText(rPudtInfo.DatFile, "")
        Return True
    End Function

    Public Function getDefString(ByRef rPudtInfo As z0repInfo, ByVal vPstrSection As String, ByVal vPstrKey As String, ByRef rPstrValue As String) As Boolean
        rPstrValue = z0message.readIni(rPudtInfo.DefFile, vPstrSection, vPstrKey)
        Return rPstrValue IsNot Nothing
    End Function

    '範囲 "開始行,開始列,終了行,終了列"
    Public Function getDefRange(ByRef rPudtInfo As z0repInfo, ByVal vPstrSection As String, ByVal vPstrKey As String, _
                                ByRef rPlngRow1 As Integer, ByRef rPlngCol1 As Integer, ByRef rPlngRow2 As Integer, ByRef rPlngCol2 As Integer) As Boolean
        Dim strValue As String = Nothing
        If (getDefString(rPudtInfo, vPstrSection, vPstrKey, strValue) = False) Then
            Return False
        End If
        Dim strItems() As String = Split(strValue, ",")
        rPlngRow1 = CInt(strItems(0))
        rPlngCol1 = CInt(strItems(1))
        rPlngRow2 = CInt(strItems(2))
        rPlngCol2 = CInt(strItems(3))
        Return True
    End Function

    Public Function openDat(ByRef rPudtInfo As z0repInfo) As Boolean
        rPudtInfo.Writer = New StreamWriter(rPudtInfo.DatFile, True)
        Return True
    End Function

    Public Sub closeDat(ByRef rPudtInfo As z0repInfo)
        If (rPudtInfo.Writer IsNot Nothing) Then
            rPudtInfo.Writer.Close()
            rPudtInfo.Writer = Nothing
        End If
    End Sub

    '1要素1行（Nothing は空行）
    Public Function putDatLineArray(ByRef rPudtInfo As z0repInfo, ByVal vPstrLines() As String) As Boolean
        For Each strLine As String In vPstrLines
            rPudtInfo.Writer.WriteLine(strLine)
        Next
        Return True
    End Function

    'コマンド行 "#名前,引数,..."（文字列の引数はクォートする）
    Private Function putCmd(ByRef rPudtInfo As z0repInfo, ByVal vPstrName As String, ByVal ParamArray vPobjArgs() As Object) As Boolean
        Dim strLine As String = "#" & vPstrName
        For Each objArg As Object In vPobjArgs
            If (TypeOf objArg Is String) Then
                MclsStr.addCsv(strLine, MclsStr.getCsvString(objArg, ""))
            Else
                MclsStr.addCsv(strLine, MclsStr.getCsvNumber(objArg, ""))
            End If
        Next
        Return putDatLineArray(rPudtInfo, New String() {strLine})
    End Function

    Public Function putCmdNewPage(ByRef rPudtInfo As z0repInfo, ByVal vPstrPage As String) As Boolean
        Return putCmd(rPudtInfo, "NewPage", vPstrPage)
    End Function

    Public Function putCmdImport(ByRef rPudtInfo As z0repInfo, ByVal vPlngRow As Integer, ByVal vPlngCol As Integer) As Boolean
        Return putCmd(rPudtInfo, "Import", vPlngRow, vPlngCol)
    End Function

    Public Function putCmdSetValue(ByRef rPudtInfo As z0repInfo, ByVal vPlngRow As Integer, ByVal vPlngCol As Integer, ByVal vPstrValue As String) As Boolean
        Return putCmd(rPudtInfo, "SetValue", vPlngRow, vPlngCol, vPstrValue)
    End Function

    Public Function putCmdPageName(ByRef rPudtInfo As z0repInfo, ByVal vPstrName As String) As Boolean
        Return putCmd(rPudtInfo, "PageName", vPstrName)
    End Function

    Public Function putCmdSetBorder(ByRef rPudtInfo As z0repInfo, ByVal vPlngRow1 As Integer, ByVal vPlngCol1 As Integer, _
                                    ByVal vPlngRow2 As Integer, ByVal vPlngCol2 As Integer, ByVal vPstrBorders As String, _
                                    ByVal vPlngLineStyle As Integer, ByVal vPlngWeight As Integer, ByVal vPlngColor As Integer) As Boolean
        Return putCmd(rPudtInfo, "SetBorder", vPlngRow1, vPlngCol1, vPlngRow2, vPlngCol2, vPstrBorders, vPlngLineStyle, vPlngWeight, vPlngColor)
    End Function

    Public Function putCmdFormatNormal(ByRef rPudtInfo As z0repInfo, ByVal vPlngHedStartRow As Integer, ByVal vPlngHedEndRow As Integer, _
                                       ByVal vPlngMeiStartRow As Integer, ByVal vPlngMeiEndRow As Integer) As Boolean
        Return putCmd(rPudtInfo, "FormatNormal", vPlngHedStartRow, vPlngHedEndRow, vPlngMeiStartRow, vPlngMeiEndRow)
    End Function

    Public Function putCmdFormatSpecial(ByRef rPudtInfo As z0repInfo, ByVal vPlngRow1 As Integer, ByVal vPlngCol1 As Integer, _
                                        ByVal vPlngRow2 As Integer, ByVal vPlngCol2 As Integer, ByVal vPlngSrcRow1 As Integer, _
                                        ByVal vPlngSrcCol1 As Integer, ByVal vPlngSrcRow2 As Integer, ByVal vPlngSrcCol2 As Integer) As Boolean
        Return putCmd(rPudtInfo, "FormatSpecial", vPlngRow1, vPlngCol1, vPlngRow2, vPlngCol2, vPlngSrcRow1, vPlngSrcCol1, vPlngSrcRow2, vPlngSrcCol2)
    End Function

    Public Function putCmdFormatSpecialRow(ByRef rPudtInfo As z0repInfo, ByVal vPlngRow1 As Integer, ByVal vPlngRow2 As Integer, _
                                           ByVal vPlngSrcRow1 As Integer, ByVal vPlngSrcRow2 As Integer) As Boolean
        Return putCmd(rPudtInfo, "FormatSpecialRow", vPlngRow1, vPlngRow2, vPlngSrcRow1, vPlngSrcRow2)
    End Function

    '帳票終了処理（initReport 前でも可）
    Public Sub termReport(ByRef rPudtInfo As z0repInfo)
        closeDat(rPudtInfo)
    End Sub

    '印刷（Excel の代わり：印刷ファイルへ書き出す）
    Public Function doPrint(ByRef rPudtInfo As z0repInfo) As Boolean
        File.Copy(rPudtInfo.DatFile, Path.ChangeExtension(rPudtInfo.DatFile, ".prn"), True)
        Return True
    End Function

    'プレビュー（Excel の代わり：標準出力へ書き出す）
    Public Function doPreview(ByRef rPudtInfo As z0repInfo) As Boolean
        Using stmOut As Stream = Console.OpenStandardOutput(), stmDat As Stream = File.OpenRead(rPudtInfo.DatFile)
            stmDat.CopyTo(stmOut)
        End Using
        Return True
    End Function

End Class
