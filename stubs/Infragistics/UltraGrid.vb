' Stand-in for Infragistics' UltraGrid (Infragistics.Win.UltraWinGrid), which no registry serves: a
' DataGridView bound to a DataTable, with the members that the program calls. Rows are chosen with
' the mouse (whole rows, several with Shift); nothing is chosen after binding. A cell shows
' its Text: a date as a short date, a Decimal amount in the currency style and a Double with two
' decimals, as the program parses them back.

''' <summary>
''' The grid. It has a single band, so DisplayLayout and Bands(0) are the grid itself.
''' </summary>
Public Class UltraGrid
    Inherits DataGridView

    Public Sub New()
        SelectionMode = DataGridViewSelectionMode.FullRowSelect
        AllowUserToAddRows = False
        [ReadOnly] = True
    End Sub

    ''' <summary>
    ''' The rows chosen now, in the order they stand in the grid.
    ''' </summary>
    Public ReadOnly Property Selected As UltraGridSelected
        Get
            Return New UltraGridSelected(Me)
        End Get
    End Property

    Public ReadOnly Property DisplayLayout As UltraGrid
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property Bands(ByVal index As Integer) As UltraGrid
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Adds an empty row to the table that the grid shows.
    ''' </summary>
    Public Function AddNew() As UltraGridRow
        Dim row As DataRow = DirectCast(DataSource, DataTable).NewRow()
        row.Table.Rows.Add(row)
        Return New UltraGridRow(row, Me)
    End Function

    Protected Overrides Sub OnDataSourceChanged(ByVal e As EventArgs)
        MyBase.OnDataSourceChanged(e)
        CurrentCell = Nothing
        ClearSelection()
    End Sub

    Protected Overrides Sub OnCellFormatting(ByVal e As DataGridViewCellFormattingEventArgs)
        MyBase.OnCellFormatting(e)
        If TypeOf e.Value Is Date OrElse TypeOf e.Value Is Decimal OrElse TypeOf e.Value Is Double Then
            e.Value = UltraGridCell.funText(e.Value)
            e.FormattingApplied = True
        End If
    End Sub
End Class

Public Class UltraGridSelected
    Public ReadOnly Rows As New List(Of UltraGridRow)

    Friend Sub New(ByVal grid As UltraGrid)
        For Each row As DataGridViewRow In grid.Rows
            If row.Selected Then Rows.Add(New UltraGridRow(DirectCast(row.DataBoundItem, DataRowView).Row, grid))
        Next
    End Sub
End Class

Public Class UltraGridRow
    Friend ReadOnly Row As DataRow
    Private ReadOnly Grid As UltraGrid

    Friend Sub New(ByVal row As DataRow, ByVal grid As UltraGrid)
        Me.Row = row
        Me.Grid = grid
    End Sub

    ''' <summary>
    ''' The cell of the column named key, without regard to case.
    ''' </summary>
    Public Function Cells(ByVal key As String) As UltraGridCell
        Return New UltraGridCell(Row, key)
    End Function

    ''' <summary>
    ''' Removes the row; the other chosen rows stay chosen.
    ''' </summary>
    Public Sub Delete()
        Dim chosen As List(Of DataRow) = Grid.Selected.Rows.ConvertAll(Function(r) r.Row)
        Row.Delete()
        For Each gridRow As DataGridViewRow In Grid.Rows
            gridRow.Selected = chosen.Contains(DirectCast(gridRow.DataBoundItem, DataRowView).Row)
        Next
    End Sub
End Class

Public Class UltraGridCell
    Private ReadOnly Row As DataRow
    Private ReadOnly Key As String

    Friend Sub New(ByVal row As DataRow, ByVal key As String)
        Me.Row = row
        Me.Key = key
    End Sub

    Friend Shared Function funText(ByVal value As Object) As String
        If TypeOf value Is Date Then Return DirectCast(value, Date).ToShortDateString()
        If TypeOf value Is Decimal Then Return DirectCast(value, Decimal).ToString("C")
        If TypeOf value Is Double Then Return DirectCast(value, Double).ToString("N2")
        Return Convert.ToString(value)
    End Function

    ''' <summary>
    ''' What the cell shows; empty for no value.
    ''' </summary>
    Public ReadOnly Property Text As String
        Get
            Return funText(Row(Key))
        End Get
    End Property

    ''' <summary>
    ''' Sets the value; text is taken in the column's type, and empty text is no value.
    ''' </summary>
    Public WriteOnly Property Value As Object
        Set(ByVal value As Object)
            If TypeOf value Is String AndAlso CStr(value) = "" AndAlso Row.Table.Columns(Key).DataType IsNot GetType(String) Then value = DBNull.Value
            Row(Key) = value
        End Set
    End Property
End Class
