'-----------------------------------------------------------------------------
' z0repInfo: stands in for the z0 framework's report information (the maker's
' framework cannot be had): the layout definition and the report file.
'-----------------------------------------------------------------------------
Public Class z0repInfo

    Friend DefFile As String            'レイアウト定義 layout/<layout>.ini
    Friend DatFile As String            '帳票データ <ReportDir>/<layout>.dat
    Friend Writer As StreamWriter       'openDat 中の帳票データ

End Class
