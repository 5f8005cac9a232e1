''' <summary>
''' Drives the link window the way a user does. Each test starts the program on the sample billing
''' database and company file, picks a record kind and presses Fetch. It then checks which records
''' land in the linked, billing-only and QuickBooks-only grids, comparing the sorted strings that
''' Sample.Shown builds. The auto-match tests fetch again with auto-match off, which shows the
''' matches were written to the database and not just displayed. Other tests cover cancelling from
''' the progress window, an empty side, a failed query, the already-linked lookup, and how
''' QuickBooks amounts, hours and names come through.
''' </summary>
Public Class FetchTests

    ''' <summary>
    ''' Each row gives the expected Shown strings for one kind: linked rows as "ID:QBLinkID",
    ''' billing rows by ID and QuickBooks rows by QBLinkID, each list sorted ordinally. For Project,
    ''' one grid holds both projects (P) and phases (PH), and for Activity, PJ-1 sits among the
    ''' DESIGN, DRAFT and SURVEY codes.
    ''' </summary>
    <Theory>
    <InlineData("Employee", "U1:E-1", "U2,U3", "E-2,E-3,E-4")>
    <InlineData("Client", "C1:CU-1", "C2,C3", "CU-2,CU-3,CU-4")>
    <InlineData("Project", "P1:CU-10,PH1:CU-12", "P2,P3,PH2,PH3", "CU-11,CU-13,CU-14,CU-15")>
    <InlineData("Vendor", "V1:VE-1", "V2,V3", "VE-2,VE-3,VE-4")>
    <InlineData("Activity", "DESIGN:IS-1", "DRAFT,PJ-1,SURVEY", "IS-2,IS-3,IS-4")>
    <InlineData("Expense", "AC1:OC-1", "AC2,AC3", "OC-2,OC-3,OC-4")>
    <InlineData("TimeEntry", "T1:TT-1", "T2", "TT-2")>
    <InlineData("Invoice", "I1:IN-1", "I2,I3", "IN-2,IN-3")>
    <InlineData("Payment", "PAY1:RP-1", "PAY2,PAY3", "RP-2,RP-3")>
    Public Sub FetchSortsRecordsIntoTheThreeGrids(ByVal sKind As String, ByVal sLinked As String, ByVal sBilling As String, ByVal sQuickBooks As String)
        Sample.Run(Sub()
                       Dim frm = Sample.Window()
                       ' Fetching twice on the same window must give the same three strings, so a
                       ' second fetch replaces the grid rows instead of adding to them.
                       For iTime = 1 To 2
                           Sample.Fetch(frm, sKind)
                           Assert.Equal(sLinked, Sample.Shown(frm.grdLinked))
                           Assert.Equal(sBilling, Sample.Shown(frm.grdBQUnLinked))
                           Assert.Equal(sQuickBooks, Sample.Shown(frm.grdQuickBooksUnLinked))
                       Next
                       ' Once the fetch is over, the progress window must no longer exist.
                       Assert.False(frmMain.DefInstance.GlobalProgress.IsCreated)
                   End Sub)
    End Sub

    ''' <summary>
    ''' Expected linked lists after auto-match. For Project, P2 and PH3 gain matches but PH2 stays
    ''' unmatched, and TimeEntry has no row here.
    ''' </summary>
    <Theory>
    <InlineData("Employee", "U1:E-1,U2:E-2")>
    <InlineData("Client", "C1:CU-1,C2:CU-2")>
    <InlineData("Project", "P1:CU-10,P2:CU-11,PH1:CU-12,PH3:CU-15")>
    <InlineData("Vendor", "V1:VE-1,V2:VE-2")>
    <InlineData("Activity", "DESIGN:IS-1,DRAFT:IS-2")>
    <InlineData("Expense", "AC1:OC-1,AC2:OC-2")>
    <InlineData("Invoice", "I1:IN-1,I2:IN-2")>
    <InlineData("Payment", "PAY1:RP-1,PAY2:RP-2")>
    Public Sub AutoMatchLinksAndStoresTheMatches(ByVal sKind As String, ByVal sLinked As String)
        Sample.Run(Sub()
                       Dim frm = Sample.Window()
                       Sample.Fetch(frm, sKind, True)
                       Assert.Equal(sLinked, Sample.Shown(frm.grdLinked))
                       ' This fetch runs with auto-match off, so the same linked list can only
                       ' come from the links the first fetch stored.
                       Sample.Fetch(frm, sKind)
                       Assert.Equal(sLinked, Sample.Shown(frm.grdLinked))
                   End Sub)
    End Sub

    <Fact>
    Public Sub PaymentAmountsKeepTheirCentsAfterAPaymentWithNoAmount()
        Sample.Run(Sub()
                       Dim frm = Sample.Window()
                       ' Nulling PAY1's amount puts a payment with no amount in front of the
                       ' auto-match, which must still match PAY1 and keep PAY2's 650.5 intact.
                       Sample.Execute("UPDATE transaction_table SET clc_payment = NULL WHERE trans_id = 'PAY1'")
                       Sample.Fetch(frm, "Payment", True)
                       Assert.Equal("PAY1:RP-1,PAY2:RP-2", Sample.Shown(frm.grdLinked))
                       ' The expected value is a Decimal, and Assert.Equal on an Object cell
                       ' compares with Equals, so a Double 650.5 in the column would fail too.
                       Assert.Equal(650.5D, DirectCast(frm.grdLinked.DataSource, DataTable).Select("PayID = 'PAY2'")(0)("Amount"))
                       Assert.Equal("RP-2", Sample.Stored("transaction_table", "trans_id", "PAY2"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub CancelStopsTheFetchAndClosesTheProgressWindow()
        Sample.Run(Sub()
                       Dim frm = Sample.Window()
                       ' BeginInvoke queues the Cancel click on the forms' thread, so it can only
                       ' run while the fetch below lets the message loop process queued calls.
                       frm.BeginInvoke(Sub() frmMain.DefInstance.GlobalProgress.Form.btnCancel.PerformClick())
                       Sample.Fetch(frm, "Employee", True)
                       ' After Cancel, all three grids are empty, and U2, unlinked in the sample,
                       ' has no stored link, so the auto-match saved nothing.
                       Assert.Equal("", Sample.Shown(frm.grdLinked) & Sample.Shown(frm.grdBQUnLinked) & Sample.Shown(frm.grdQuickBooksUnLinked))
                       Assert.Equal("", Sample.Stored("user_table", "user_id", "U2"))
                       Assert.False(frmMain.DefInstance.GlobalProgress.IsCreated)
                   End Sub)
    End Sub

    <Fact>
    Public Sub AnEmptySideIsToldAndLeavesTheGridsEmpty()
        Dim messages = Sample.Run(Sub()
                                      Dim frm = Sample.Window()
                                      ' With every account code gone, the billing side of Expense
                                      ' is empty, and the fetch must report that and fill no grid.
                                      Sample.Execute("DELETE FROM account_code")
                                      Sample.Fetch(frm, "Expense")
                                      Assert.Equal("", Sample.Shown(frm.grdLinked) & Sample.Shown(frm.grdBQUnLinked) & Sample.Shown(frm.grdQuickBooksUnLinked))
                                      ' Restarts on a company file with an empty Company element,
                                      ' leaving the QuickBooks side without employees.
                                      Assert.True(Sample.funStart("<Company />"))
                                      Sample.Fetch(frm, "Employee")
                                      Assert.Equal("", Sample.Shown(frm.grdLinked) & Sample.Shown(frm.grdBQUnLinked) & Sample.Shown(frm.grdQuickBooksUnLinked))
                                  End Sub)
        ' The messages come in the order of the two fetches, and each joins its two lines with
        ' vbCr.
        Assert.Equal({"There are no Expense Codes" & vbCr & "in the IxroLio data file.",
                      "There are no Employees" & vbCr & "in the QuickBooks company file."}, messages)
    End Sub

    <Fact>
    Public Sub AFailedFetchShowsTheError()
        Dim messages = Sample.Run(Sub()
                                      Dim frm = Sample.Window()
                                      Sample.Execute("DROP TABLE account_code")
                                      ' Dropping the table makes the billing query throw;
                                      ' funGetData is called directly so its False result can be
                                      ' checked.
                                      Assert.False(clsIXRERIXProcs.funGetData(DataModule.Expense, frm.grdLinked, frm.grdBQUnLinked, frm.grdQuickBooksUnLinked))
                                      clsProgress.subCloseProgressWindow()
                                  End Sub)
        ' Exactly one message box appears, and its text names the missing table.
        Assert.Contains("account_code", Assert.Single(messages))
    End Sub

    <Fact>
    Public Sub AQuickBooksRecordLinkedOnceIsNotGivenAgain()
        Sample.Run(Sub()
                       Assert.True(Sample.funStart())
                       ' The lookup is per kind: E-1 counts as linked for Employee but not for
                       ' Vendor.
                       Assert.True(clsIXRERIXProcs.funIsAlredyLinked("Employee", "E-1"))
                       Assert.False(clsIXRERIXProcs.funIsAlredyLinked("Vendor", "E-1"))
                       ' The lower-case "vendor" still finds VE-1, so the kind is matched without
                       ' regard to case.
                       Assert.True(clsIXRERIXProcs.funIsAlredyLinked("vendor", "VE-1"))
                       Assert.False(clsIXRERIXProcs.funIsAlredyLinked("Employee", "VE-1"))
                       Assert.True(clsIXRERIXProcs.funIsAlredyLinked("Client", "CU-1"))
                       ' For Project, both a project's link (CU-10) and a phase's link (CU-12)
                       ' count.
                       Assert.True(clsIXRERIXProcs.funIsAlredyLinked("Project", "CU-10"))
                       Assert.True(clsIXRERIXProcs.funIsAlredyLinked("Project", "CU-12"))
                       Assert.True(clsIXRERIXProcs.funIsAlredyLinked("Activity", "IS-1"))
                       Assert.True(clsIXRERIXProcs.funIsAlredyLinked("Expense", "OC-1"))
                       Assert.True(clsIXRERIXProcs.funIsAlredyLinked("TimeEntry", "TT-1"))
                       Assert.True(clsIXRERIXProcs.funIsAlredyLinked("Invoice", "IN-1"))
                       Assert.False(clsIXRERIXProcs.funIsAlredyLinked("Payment", "IN-1"))
                       Assert.True(clsIXRERIXProcs.funIsAlredyLinked("Payment", "RP-1"))
                       Assert.False(clsIXRERIXProcs.funIsAlredyLinked("Invoice", "RP-1"))
                       ' CU-2 exists in QuickBooks but no record links to it, so the answer is
                       ' False.
                       Assert.False(clsIXRERIXProcs.funIsAlredyLinked("Client", "CU-2"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub QuickBooksValuesAreReadAsTheCodeRulesSay()
        Sample.Run(Sub()
                       Dim frm = Sample.Window()
                       Sample.Fetch(frm, "Invoice")
                       ' An empty filter with sort on QBLinkID orders the unlinked invoices IN-2
                       ' then IN-3, so rows(0) is IN-2.
                       Dim rows = DirectCast(frm.grdQuickBooksUnLinked.DataSource, DataTable).Select("", "QBLinkID")
                       Assert.Equal(1650.0, rows(0)("QBInvoiceAmt"))
                       Assert.Equal(500.0, rows(1)("QBInvoiceAmt"))
                       Sample.Fetch(frm, "TimeEntry")
                       ' Hours reach both the unlinked TT-2 row and the linked TT-1 row.
                       Assert.Equal(2.75, DirectCast(frm.grdQuickBooksUnLinked.DataSource, DataTable).Rows(0)("QBHrs"))
                       Assert.Equal(2.5, DirectCast(frm.grdLinked.DataSource, DataTable).Rows(0)("QBHrs"))
                       Sample.Fetch(frm, "Payment")
                       rows = DirectCast(frm.grdQuickBooksUnLinked.DataSource, DataTable).Select("", "QBLinkID")
                       ' Sorted by QBLinkID, rows(0) is RP-2 and rows(1) is RP-3.
                       Assert.Equal("Acme Corp", rows(0)("QBClientName"))
                       Assert.Equal("Delta Co", rows(1)("QBClientName"))
                   End Sub)
    End Sub

End Class
