'-----------------------------------------------------------------------------
' VB6.Format: stands in for the VB6 compatibility library, which is not to be
' had here. Hands on to Microsoft.VisualBasic's Format.
'-----------------------------------------------------------------------------
Namespace Global.Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        Public Function Format(ByVal vPobjExpression As Object, Optional ByVal vPstrStyle As String = "") As String
            Return Strings.Format(vPobjExpression, vPstrStyle)
        End Function

    End Module

End Namespace
