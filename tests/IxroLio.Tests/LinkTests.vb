''' <summary>
''' Each test fetches a kind, chooses rows in the grids as clicks would, and presses Link or Unlink.
''' It then checks both the grids and the billing database through Sample.Stored, and fetches again
''' to see the change survive a reload. A link must be written to every table given for the kind,
''' and an unlink must clear each of them. Sample.Run returns the texts of the message boxes, so the
''' successful cases assert there were none, and the wrong-choice test checks that its clicks only
''' raise messages.
''' </summary>
Public Class LinkTests

    ''' <summary>
    ''' Whether the billing database holds the link in each of the places given as
    ''' "table:key[:column]", the column being QBLinkID unless named.
    ''' </summary>
    Private Shared Sub subAssertStored(ByVal sPlaces As String, ByVal sID As String, ByVal sLink As String)
        ' For example, "contact:contact_id:qb_id" reads column qb_id of contact where contact_id
        ' is the ID, while "user_table:user_id" reads QBLinkID.
        For Each sPlace In sPlaces.Split(","c)
            Dim parts = sPlace.Split(":"c)
            Assert.Equal(sLink, Sample.Stored(parts(0), parts(1), sID, If(parts.Length > 2, parts(2), "QBLinkID")))
        Next
    End Sub

    ''' <summary>
    ''' The ID column's name differs by kind (EmployeeID for employees), so the first column is
    ''' looked up from the grid's table instead of being named.
    ''' </summary>
    Private Shared Function funFirstColumn(ByVal grid As DataGridView) As String
        Return DirectCast(grid.DataSource, DataTable).Columns(0).ColumnName
    End Function

    ''' <summary>
    ''' The Activity rows link IS-3 once from a preference code and once from a project job code,
    ''' and each writes to its own table. The phase PH2 writes to project_phase, not Project.
    ''' </summary>
    <Theory>
    <InlineData("Employee", "U3", "E-3", "user_table:user_id,USER_HR:user_id,user_contact:user_id")>
    <InlineData("Client", "C3", "CU-3", "contact:contact_id")>
    <InlineData("Project", "P3", "CU-13", "Project:project_id")>
    <InlineData("Project", "PH2", "CU-14", "project_phase:project_phase_id")>
    <InlineData("Vendor", "V3", "VE-3", "contact:contact_id:qb_id")>
    <InlineData("Activity", "SURVEY", "IS-3", "pref_job_codes:pref_job_code_id")>
    <InlineData("Activity", "PJ-1", "IS-3", "project_job_code:project_job_code_id")>
    <InlineData("Expense", "AC3", "OC-3", "account_code:account_code_id")>
    <InlineData("TimeEntry", "T2", "TT-2", "time_expense:time_expense_id")>
    <InlineData("Invoice", "I3", "IN-3", "invoice:invoice_id")>
    <InlineData("Payment", "PAY3", "RP-3", "transaction_table:trans_id")>
    Public Sub LinkStoresTheChosenPairAndMovesItToTheLinkedGrid(ByVal sKind As String, ByVal sID As String, ByVal sLink As String, ByVal sPlaces As String)
        Dim messages = Sample.Run(Sub()
                                      Dim frm = Sample.Window()
                                      Sample.Fetch(frm, sKind)
                                      Sample.Choose(frm.grdBQUnLinked, funFirstColumn(frm.grdBQUnLinked), sID)
                                      Sample.Choose(frm.grdQuickBooksUnLinked, "QBLinkID", sLink)
                                      frm.btnLink.PerformClick()
                                      subAssertStored(sPlaces, sID, sLink)
                                      ' Splitting on commas makes these exact-element checks, so
                                      ' an ID cannot match inside a longer entry.
                                      Assert.Contains(sID & ":" & sLink, Sample.Shown(frm.grdLinked).Split(","c))
                                      Assert.DoesNotContain(sID, Sample.Shown(frm.grdBQUnLinked).Split(","c))
                                      Assert.DoesNotContain(sLink, Sample.Shown(frm.grdQuickBooksUnLinked).Split(","c))
                                      ' A fresh fetch reads back from the database, so the pair
                                      ' must still be linked after it.
                                      Sample.Fetch(frm, sKind)
                                      Assert.Contains(sID & ":" & sLink, Sample.Shown(frm.grdLinked).Split(","c))
                                  End Sub)
        Assert.Empty(messages)
    End Sub

    ''' <summary>
    ''' The Project row unlinks a project and a phase in one click and checks each in its own table.
    ''' </summary>
    <Theory>
    <InlineData("Employee", "U1", "E-1", "user_table:user_id,USER_HR:user_id,user_contact:user_id")>
    <InlineData("Client", "C1", "CU-1", "contact:contact_id")>
    <InlineData("Project", "P1,PH1", "CU-10,CU-12", "Project:project_id,project_phase:project_phase_id")>
    <InlineData("Vendor", "V1", "VE-1", "contact:contact_id:qb_id")>
    <InlineData("Activity", "DESIGN", "IS-1", "pref_job_codes:pref_job_code_id")>
    <InlineData("Expense", "AC1", "OC-1", "account_code:account_code_id")>
    <InlineData("TimeEntry", "T1", "TT-1", "time_expense:time_expense_id")>
    <InlineData("Invoice", "I1", "IN-1", "invoice:invoice_id")>
    <InlineData("Payment", "PAY1", "RP-1", "transaction_table:trans_id")>
    Public Sub UnlinkClearsTheChosenRowsAndReturnsThemToBothSides(ByVal sKind As String, ByVal sIDs As String, ByVal sLinks As String, ByVal sPlaces As String)
        Dim messages = Sample.Run(Sub()
                                      Dim frm = Sample.Window()
                                      Sample.Fetch(frm, sKind)
                                      Sample.Choose(frm.grdLinked, funFirstColumn(frm.grdLinked), sIDs.Split(","c))
                                      frm.btnUnLink.PerformClick()
                                      For Each sID In sIDs.Split(","c)
                                          ' An empty string is expected because Stored turns a
                                          ' null column into "".
                                          subAssertStored(sPlaces, sID, "")
                                          Assert.Contains(sID, Sample.Shown(frm.grdBQUnLinked).Split(","c))
                                          ' Without a split this is a substring check, so the ID
                                          ' may not appear anywhere in the linked string.
                                          Assert.DoesNotContain(sID, Sample.Shown(frm.grdLinked))
                                      Next
                                      For Each sLink In sLinks.Split(","c)
                                          Assert.Contains(sLink, Sample.Shown(frm.grdQuickBooksUnLinked).Split(","c))
                                      Next
                                      Sample.Fetch(frm, sKind)
                                      ' Intersect keeps the order of the sorted grid, so it equals
                                      ' sIDs only when sIDs is already in ordinal order, as "P1"
                                      ' sorts before "PH1".
                                      Assert.Equal(sIDs.Split(","c), Sample.Shown(frm.grdBQUnLinked).Split(","c).Intersect(sIDs.Split(","c)))
                                  End Sub)
        Assert.Empty(messages)
    End Sub

    <Fact>
    Public Sub AWrongChoiceIsToldAndChangesNothing()
        ' Snapshot of all three grids after the fetch; no failed click below may change it.
        Dim sGrids As String = ""
        Dim messages = Sample.Run(Sub()
                                      Dim frm = Sample.Window()
                                      Sample.Fetch(frm, "Employee")
                                      sGrids = Sample.Shown(frm.grdLinked) & "|" & Sample.Shown(frm.grdBQUnLinked) & "|" & Sample.Shown(frm.grdQuickBooksUnLinked)
                                      ' Link with nothing chosen on either side.
                                      frm.btnLink.PerformClick()
                                      ' Two billing rows chosen gets the same message as none, so
                                      ' Link needs exactly one billing row.
                                      Sample.Choose(frm.grdBQUnLinked, "EmployeeID", "U2", "U3")
                                      Sample.Choose(frm.grdQuickBooksUnLinked, "QBLinkID", "E-2")
                                      frm.btnLink.PerformClick()
                                      Sample.Choose(frm.grdBQUnLinked, "EmployeeID", "U2")
                                      ' No QuickBooks value is given, so that grid ends with
                                      ' nothing chosen.
                                      Sample.Choose(frm.grdQuickBooksUnLinked, "QBLinkID")
                                      frm.btnLink.PerformClick()
                                      ' Unlink with no linked row chosen.
                                      frm.btnUnLink.PerformClick()
                                      Assert.Equal(sGrids, Sample.Shown(frm.grdLinked) & "|" & Sample.Shown(frm.grdBQUnLinked) & "|" & Sample.Shown(frm.grdQuickBooksUnLinked))
                                      Assert.Equal("", Sample.Stored("user_table", "user_id", "U2"))
                                      ' U1 keeps its sample link E-1, so the failed clicks removed
                                      ' nothing.
                                      Assert.Equal("E-1", Sample.Stored("user_table", "user_id", "U1"))
                                  End Sub)
        ' One message per failed click, in click order.
        Assert.Equal({"Please select the IxroLio record that you would like to link.",
                      "Please select the IxroLio record that you would like to link.",
                      "Please select the QuickBooks record that you would like to link.",
                      "Please select the record that you would like to unlink."}, messages)
    End Sub

End Class
