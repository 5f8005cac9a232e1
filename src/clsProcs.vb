Option Explicit On

Imports System.Data.OleDb

''' <summary>
''' Helpers of the match code: statements against the billing database, the vendor contact types and
''' the error message.
''' </summary>
Friend Class clsProcs

    ''' <summary>
    ''' Runs a statement that returns no rows and gives the number of rows it changed. A failed
    ''' statement throws to the caller.
    ''' </summary>
    Friend Shared Function funExecuteQuery(ByVal sSQL As String) As Integer
        Return New OleDbCommand(sSQL, [Global].Connection).ExecuteNonQuery()
    End Function

    ''' <summary>
    ''' Gives the first value that a query returns as text, or "" when it returns none. A failed
    ''' statement throws to the caller.
    ''' </summary>
    Friend Shared Function funExecuteScalar(ByVal sSQL As String) As String
        Dim oValue As Object = New OleDbCommand(sSQL, [Global].Connection).ExecuteScalar()
        If oValue Is Nothing OrElse IsDBNull(oValue) Then Return ""
        Return oValue.ToString()
    End Function

    ''' <summary>
    ''' The contact types of vendors, as a list of SQL literals for an IN ().
    ''' </summary>
    Friend Shared Function gf_GetConTypes() As String
        Return "'Vendor','Consultant'"
    End Function

    ''' <summary>
    ''' Tells the user of a failure when bShowMessage is True.
    ''' </summary>
    Friend Shared Sub subExceptionHandler(ByVal ex As Exception, ByVal bShowMessage As Boolean)
        If bShowMessage Then
            MessageBox.Show(ex.Message, gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

End Class
