'-----------------------------------------------------------------------------
' z0message: stands in for the z0 framework's message class (the maker's
' framework cannot be had). Reads message.ini beside the exe.
'-----------------------------------------------------------------------------
Public Class z0message

    '[group] の key= の文言を返す
    Public Function getMessage(ByVal vPstrGroup As String, ByVal vPstrKey As String) As String
        Return readIni(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "message.ini"), vPstrGroup, vPstrKey)
    End Function

    'INIファイルの [section] key= の値（無ければ Nothing）
    Friend Shared Function readIni(ByVal vPstrFile As String, ByVal vPstrSection As String, ByVal vPstrKey As String) As String
        Dim strSection As String = ""
        For Each strLine As String In File.ReadAllLines(vPstrFile)
            strLine = strLine.Trim()
            If (strLine.StartsWith("[") AndAlso strLine.EndsWith("]")) Then
                strSection = strLine.Substring(1, strLine.Length - 2)
            ElseIf (strSection = vPstrSection AndAlso strLine.StartsWith(vPstrKey & "=")) Then
                Return strLine.Substring(vPstrKey.Length + 1)
            End If
        Next
        Return Nothing
    End Function

End Class
