'-----------------------------------------------------------------------------
' z0string: stands in for the z0 framework's string class (the maker's framework
' cannot be had). Only the members that NSPR5071Main.vb calls.
'-----------------------------------------------------------------------------
Public Class z0string

    'CSV行に項目を追加する（Nothing の行は "" とみなす）
    Public Sub addCsv(ByRef rPstrLine As String, ByVal vPstrField As String)
        rPstrLine = rPstrLine & "," & vPstrField
    End Sub

    '文字列項目（ダブルクォートで囲み、内部のクォートは二重にする）
    Public Function getCsvString(ByVal vPobjValue As Object, ByVal vPstrFormat As String) As String
        If (vPobjValue Is Nothing OrElse IsDBNull(vPobjValue)) Then
            Return ""
        End If
        Dim strText As String = CStr(vPobjValue)
        If (vPstrFormat <> "") Then
            strText = Format(vPobjValue, vPstrFormat)
        End If
        Return """" & strText.Replace("""", """""") & """"
    End Function

    '数値項目（数式 "=..." はそのまま）
    Public Function getCsvNumber(ByVal vPobjValue As Object, ByVal vPstrFormat As String) As String
        If (vPobjValue Is Nothing OrElse IsDBNull(vPobjValue)) Then
            Return ""
        End If
        If (vPstrFormat <> "" AndAlso Not CStr(vPobjValue).StartsWith("=")) Then
            Return Format(vPobjValue, vPstrFormat)
        End If
        Return CStr(vPobjValue)
    End Function

    'パラメタ文字列に値を追加する（日付は yyyy/MM/dd）
    Public Function addParam(ByVal vPstrParams As String, ByVal vPobjValue As Object) As String
        If (TypeOf vPobjValue Is Date) Then
            Return vPstrParams & "," & CDate(vPobjValue).ToString("yyyy/MM/dd")
        End If
        Return vPstrParams & "," & CStr(vPobjValue)
    End Function

    'Shift_JIS でのバイト数（全角は2）
    Public Function length(ByVal vPstrText As String) As Integer
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(vPstrText)
    End Function

End Class
