'-----------------------------------------------------------------------------
' z0dbResultset: stands in for the z0 framework's resultset (the maker's
' framework cannot be had): the loaded rows and the current position.
'-----------------------------------------------------------------------------
Public Class z0dbResultset

    Friend Table As DataTable           '読込済みの行（クローズ時は Nothing）
    Friend Position As Integer          'カレント行

End Class
