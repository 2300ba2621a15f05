'-----------------------------------------------------------------------------
' z0repUtils: stands in for the z0 framework's report utilities (the maker's
' framework cannot be had). Only the members that NSPR5071Main.vb calls.
'-----------------------------------------------------------------------------
Public Class z0repUtils

    'コマンドライン引数をカンマで分割する
    Public Sub getParams(ByVal vPstrParams As String, ByRef rPstrValues() As String)
        rPstrValues = Split(vPstrParams, ",")
    End Sub

End Class
