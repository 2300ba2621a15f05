'-----------------------------------------------------------------------------
' z0database: stands in for the z0 framework's database class (the maker's
' framework cannot be had). PostgreSQL through Npgsql; the connection string
' "nspr" comes from App.config, the queries from sql/<pid>/<name>.sql.
'-----------------------------------------------------------------------------
Public Class z0database

    Private MclsConn As Npgsql.NpgsqlConnection
    Private MstrLastError As String = ""

    'DB接続
    Public Function connect() As Boolean
        Try
            MclsConn = New Npgsql.NpgsqlConnection(Configuration.ConfigurationManager.ConnectionStrings("nspr").ConnectionString)
            MclsConn.Open()
            Return True
        Catch ex As Exception
            MstrLastError = ex.Message
            MclsConn = Nothing
            Return False
        End Try
    End Function

    Public Function getLastError() As String
        Return MstrLastError
    End Function

    'DB切断（未接続でも可）
    Public Sub disconnect()
        If (MclsConn IsNot Nothing) Then
            MclsConn.Close()
            MclsConn = Nothing
        End If
    End Sub

    'SQLファイルを実行し、結果を rs に読み込む（パラメタは @p0, @p1, ... にテキストで渡す）
    Public Function openResultsetFile(ByRef rs As z0dbResultset, ByVal vPstrPid As String, ByVal vPstrName As String, ByVal vPstrParams As String) As Boolean
        Try
            Dim strSql As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sql", vPstrPid, vPstrName & ".sql"))
            Dim strValues() As String = Split(vPstrParams, ",")
            Using cmd As New Npgsql.NpgsqlCommand(strSql, MclsConn)
                For i As Integer = 0 To strValues.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, NpgsqlTypes.NpgsqlDbType.Text, strValues(i))
                Next
                Dim tbl As New DataTable
                Using reader As Npgsql.NpgsqlDataReader = cmd.ExecuteReader()
                    tbl.Load(reader)
                End Using
                rs.Table = tbl
                rs.Position = 0
            End Using
            Return True
        Catch ex As Exception
            MstrLastError = ex.Message
            Return False
        End Try
    End Function

    Public Function isEOF(ByVal rs As z0dbResultset) As Boolean
        Return rs.Table Is Nothing OrElse rs.Position >= rs.Table.Rows.Count
    End Function

    Public Sub moveNext(ByVal rs As z0dbResultset)
        rs.Position = rs.Position + 1
    End Sub

    'カレント行の値を文字列で返す（DBNull、クローズ・EOF 時は ""）
    Public Function getStringValue(ByVal rs As z0dbResultset, ByVal vPstrColumn As String) As String
        If (isEOF(rs)) Then
            Return ""
        End If
        Return Convert.ToString(rs.Table.Rows(rs.Position)(vPstrColumn), Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Sub closeResultset(ByVal rs As z0dbResultset)
        rs.Table = Nothing
    End Sub

End Class
