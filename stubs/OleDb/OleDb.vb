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
        Private ReadOnly Sqlite As SqliteCommand

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            Sqlite = New OleDbCommand(selectCommandText, selectConnection).Sqlite
        End Sub

        ' Each row keeps its own value: SqliteDataAdapter would type a column with no declared type
        ' (an expression) from the first row's value and convert every later row to it.
        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Using reader As SqliteDataReader = Sqlite.ExecuteReader()
                For iField As Integer = 0 To reader.FieldCount - 1
                    dataTable.Columns.Add(reader.GetName(iField), GetType(Object))
                Next
                While reader.Read()
                    Dim values(reader.FieldCount - 1) As Object
                    reader.GetValues(values)
                    dataTable.Rows.Add(values)
                End While
            End Using
            Return dataTable.Rows.Count
        End Function

        Public Sub Dispose()
            Sqlite.Dispose()
        End Sub
    End Class

End Namespace
