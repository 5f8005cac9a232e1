' Stand-in for System.Data.OleDb: the OLE DB provider and the SQL Server database behind it cannot be
' had here, and Mono's own OleDb throws on every call. These classes are compiled into the program,
' so that they take the place of System.Data's, and hand on to SQLite (Mono.Data.Sqlite): the
' connection string's Data Source is the database file, and SQL Server's ISNULL(a, b) becomes
' SQLite's IFNULL(a, b). Only the members that the program calls are here.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Sqlite As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Dim builder As New Common.DbConnectionStringBuilder With {.ConnectionString = connectionString}
            Sqlite = New SqliteConnection("Data Source=" & CStr(builder("Data Source")))
        End Sub

        Public Sub Open()
            Sqlite.Open()
        End Sub
    End Class

    Public Class OleDbCommand
        Friend ReadOnly Sqlite As SqliteCommand

        Public Sub New(ByVal commandText As String, ByVal connection As OleDbConnection)
            Sqlite = New SqliteCommand(Regex.Replace(commandText, "\bISNULL\s*\(", "IFNULL(", RegexOptions.IgnoreCase), connection.Sqlite)
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Return Sqlite.ExecuteNonQuery()
        End Function

        Public Function ExecuteScalar() As Object
            Return Sqlite.ExecuteScalar()
        End Function
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly Sqlite As SqliteDataAdapter

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            Sqlite = New SqliteDataAdapter(New OleDbCommand(selectCommandText, selectConnection).Sqlite)
        End Sub

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Return Sqlite.Fill(dataTable)
        End Function

        Public Sub Dispose()
            Sqlite.Dispose()
        End Sub
    End Class

End Namespace
