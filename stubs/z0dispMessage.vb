'-----------------------------------------------------------------------------
' z0dispMessage: stands in for the z0 framework's message box class (the
' maker's framework cannot be had).
'-----------------------------------------------------------------------------
Public Class z0dispMessage

    '警告メッセージを表示する
    Public Sub dispWarning(ByVal vPstrMessage As String)
        MsgBox(vPstrMessage, vbExclamation)
    End Sub

End Class
