Imports System.Collections.Concurrent
Imports System.IO
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports Mono.Data.Sqlite

' The forms belong to one thread, so every test runs on it, one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The sample data of stubs/sample started as the program starts it, on a fresh copy of the billing
''' database, and the means to drive the window as a user does.
''' </summary>
Friend Module Sample
    Private ReadOnly Work As New BlockingCollection(Of Action)
    Private ReadOnly UiThread As Thread = funStartThread()
    Private ReadOnly Here As String = AppDomain.CurrentDomain.BaseDirectory
    Private Database As String

    Private Function funStartThread() As Thread
        Dim thread As New Thread(Sub()
                                     For Each action In Work.GetConsumingEnumerable()
                                         action()
                                     Next
                                 End Sub) With {.IsBackground = True}
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        Return thread
    End Function

    ''' <summary>
    ''' Runs the action on the forms' thread. Each message box it shows is closed, and its text
    ''' returned.
    ''' </summary>
    Friend Function Run(ByVal action As Action) As List(Of String)
        Dim messages As New List(Of String)
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEventSlim
        Work.Add(Sub()
                     Dim timer As New Windows.Forms.Timer With {.Interval = 20}
                     AddHandler timer.Tick, Sub() subCloseMessages(messages)
                     timer.Start()
                     Try
                         action()
                     Catch ex As Exception
                         failure = ex
                     Finally
                         timer.Dispose()
                         done.Set()
                     End Try
                 End Sub)
        done.Wait()
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
        Return messages
    End Function

    Private Sub subCloseMessages(ByVal messages As List(Of String))
        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            messages.Add(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)))
            box.Close()
        Next
    End Sub

    ''' <summary>
    ''' Builds the sample billing database in a new folder, writes a settings file for it and the
    ''' company file (the sample one unless another is given), and starts the program on it.
    ''' </summary>
    Friend Function funStart(Optional ByVal sCompany As String = Nothing) As Boolean
        Dim sFolder = Path.Combine(Path.GetTempPath(), "IxroLio-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sFolder)
        Database = Path.Combine(sFolder, "billing.db")
        Using connection As New SqliteConnection("Data Source=" & Database)
            connection.Open()
            Using command As New SqliteCommand(File.ReadAllText(Path.Combine(Here, "BillingSchema.sql")) & File.ReadAllText(Path.Combine(Here, "billing.sql")), connection)
                command.ExecuteNonQuery()
            End Using
        End Using
        Dim sCompanyFile = Path.Combine(Here, "company.xml")
        If sCompany IsNot Nothing Then
            sCompanyFile = Path.Combine(sFolder, "company.xml")
            File.WriteAllText(sCompanyFile, sCompany)
        End If
        Dim sSettings = Path.Combine(sFolder, "IxroLio.ini")
        File.WriteAllLines(sSettings, {"Provider=SQLOLEDB", "Database=" & Database, "CompanyFile=" & sCompanyFile})
        Return frmMain.funStartUp(sSettings)
    End Function

    ''' <summary>
    ''' Starts on the sample data and shows the window, with auto-match off.
    ''' </summary>
    Friend Function Window() As frmMainQBLink
        Assert.True(funStart())
        frmMainQBLink.DefInstance.Show()
        frmMainQBLink.DefInstance.chkAutoMatch.Checked = False
        Return frmMainQBLink.DefInstance
    End Function

    ''' <summary>
    ''' Chooses the kind of record and presses Fetch.
    ''' </summary>
    Friend Sub Fetch(ByVal frm As frmMainQBLink, ByVal sKind As String, Optional ByVal bAutoMatch As Boolean = False)
        frm.cboModule.SelectedItem = [Enum].Parse(GetType(DataModule), sKind)
        frm.chkAutoMatch.Checked = bAutoMatch
        frm.btnFetch.PerformClick()
    End Sub

    ''' <summary>
    ''' The rows the grid shows, sorted and joined with commas: a billing record by its ID (the first
    ''' column), a QuickBooks record by its QBLinkID, and a linked row as both, "ID:QBLinkID".
    ''' </summary>
    Friend Function Shown(ByVal grid As DataGridView) As String
        Dim rows As New List(Of String)
        For Each gridRow As DataGridViewRow In grid.Rows
            Dim row = DirectCast(gridRow.DataBoundItem, DataRowView).Row
            If row.Table.Columns(0).ColumnName.StartsWith("QB") Then
                rows.Add(row("QBLinkID").ToString())
            ElseIf row.Table.Columns.Contains("QBLinkID") Then
                rows.Add(row(0).ToString() & ":" & row("QBLinkID").ToString())
            Else
                rows.Add(row(0).ToString())
            End If
        Next
        rows.Sort(StringComparer.Ordinal)
        Return String.Join(",", rows)
    End Function

    ''' <summary>
    ''' Chooses the rows whose column holds one of the values, and no other, as clicks do: the first
    ''' of them becomes the current row.
    ''' </summary>
    Friend Sub Choose(ByVal grid As DataGridView, ByVal sColumn As String, ParamArray ByVal values() As String)
        grid.ClearSelection()
        Dim chosen = grid.Rows.Cast(Of DataGridViewRow)().Where(Function(r) values.Contains(DirectCast(r.DataBoundItem, DataRowView)(sColumn).ToString())).ToList()
        If chosen.Count > 0 Then grid.CurrentCell = chosen(0).Cells(0)
        chosen.ForEach(Sub(r) r.Selected = True)
    End Sub

    ''' <summary>
    ''' What the billing database holds in one column of one row, read apart from the program.
    ''' </summary>
    Friend Function Stored(ByVal sTable As String, ByVal sKey As String, ByVal sID As String, Optional ByVal sColumn As String = "QBLinkID") As String
        Using connection As New SqliteConnection("Data Source=" & Database)
            connection.Open()
            Using command As New SqliteCommand("SELECT " & sColumn & " FROM " & sTable & " WHERE " & sKey & " = @id", connection)
                command.Parameters.AddWithValue("@id", sID)
                Return Convert.ToString(command.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs a statement without values against the billing database, apart from the program.
    ''' </summary>
    Friend Sub Execute(ByVal sSQL As String)
        Using connection As New SqliteConnection("Data Source=" & Database)
            connection.Open()
            Using command As New SqliteCommand(sSQL, connection)
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Module
