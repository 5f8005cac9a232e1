' Rebuilds, for one chosen kind of record, three in-memory tables that compare local database rows
' with records read from QuickBooks through QBFC, then binds them to three grids. funGetData
' clears the shared LinkedTables, AOTables and QBTables entries for that kind. It fetches the
' QuickBooks list through a helper and loads the local rows with one SQL query. It then makes up
' to three passes: local rows whose stored link ID equals a QuickBooks ID; local rows paired by
' field equality when the main form's AutoMatch flag is on, each pairing also written back to the
' database; and QuickBooks records that no linked row claims. Local rows left unpaired go to the
' local-only table. A progress window is opened first and closed before binding, its cancel flag
' is polled in every loop, and the Boolean result turns False only when an exception reached the
' Catch block.
Option Strict Off
Option Explicit On
Imports QBFC5Lib

Partial Public Class clsIXRERIXProcs

#Region "Fetch Data"

    ''' <summary>
    ''' Takes the record kind to show and the three grids to fill. The grid variables are never
    ''' reassigned, only given new DataSource values. QuickBooks data comes from one of the funGet
    ''' helpers and local data from an OleDb query on [Global].Connection. The shared tables for
    ''' that kind are filled, and the result is True unless an exception was caught. A cancel, an
    ''' empty local result or a Nothing QuickBooks list still returns True.
    ''' </summary>
    Friend Shared Function funGetData(ByVal dmSelected As DataModule, ByRef grdLinked As Infragistics.Win.UltraWinGrid.UltraGrid, ByRef grdBQUnLinked As Infragistics.Win.UltraWinGrid.UltraGrid, ByRef grdQuickBooksUnLinked As Infragistics.Win.UltraWinGrid.UltraGrid) As Boolean

        ' Created anew inside whichever case runs. It stays Nothing when the QuickBooks list came
        ' back Nothing and the query was never built, which is why Finally tests it before
        ' Dispose.
        Dim daUserData As OleDb.OleDbDataAdapter                        'Data Adapter
        ' Reused for every row built, whether it ends in the linked, local-only or QuickBooks-only
        ' table. Each NewRow call is paired with Add on the same table, since a DataRow can only
        ' be added to the table that created it.
        Dim drLinked As DataRow                                         'Linked Table Data Row
        ' Holds the local query result for the one case that runs; a call fills it once, so rows
        ' of different kinds never mix. Its column names are the SQL aliases, so renaming an alias
        ' means changing every Item lookup in that case.
        Dim dtData As New DataTable                                'Data Table
        ' Starts True and is set False only in the Catch block, so an empty data set or a cancel
        ' still reports success.
        Dim bCompleted As Boolean = True                                  'Flag to indicate that the run ended without an error

        ' Row index into dtData. It is declared Long, and Rows(lRow) relies on the implicit
        ' narrowing to Integer that Option Strict Off permits.
        Dim lRow As Long                                                'Loop Index - Data
        ' Index into the QBFC list for GetAt, running from 0 to Count - 1; all three passes of a
        ' case reuse it.
        Dim lRowQB As Long                                              'Loop Index - QuickBooks
        ' Last valid row index, Rows.Count - 1; an empty result gives -1, which is what the
        ' no-data test checks.
        Dim lRowMax As Long                                             'Maximum index of data records

        ' Reset to False for each local row and set True when either the stored-link pass or the
        ' auto-match pass produces a linked row; still False means the row goes to the local-only
        ' table.
        Dim bFound As Boolean                                           'Flag to indicate match

        ' Holds first the SELECT for the case and later each UPDATE that records an auto-match;
        ' the SELECT text is not read again after Fill, so overwriting it affects nothing.
        Dim sSQL As String
        ' Filled from clsProcs.gf_GetConTypes and spliced verbatim inside IN (...), so the value
        ' has to be a list the SQL dialect accepts there.
        Dim sUserType As String
        Dim sName As String
        ' Copy of the local row's stored link, taken once before the QuickBooks scan so the Item
        ' lookup and string conversion are not repeated for every QuickBooks record.
        Dim sQBLinkID As String                                         'Stored link ID cache
        ' sFName, sLName, sMI and sCo hold the QuickBooks side of an auto-match test. An absent
        ' QBFC field becomes an empty string, so it can equal a local value that was blank or
        ' null.
        Dim sFName As String                                            'First Name cache
        Dim sLName As String                                            'Last Name cache
        Dim sMI As String                                               'Middle Initial cache
        Dim sCo As String                                               'Company Name cache

        ' All cases sit inside one Try. An exception at any step, whether the query, a QBFC access
        ' or a column lookup, skips the rest of that case, including closing the progress window
        ' and binding the grids, and control goes to the Catch.
        Try

            ' Exactly one branch runs per call. A DataModule value with no Case here touches no
            ' table or grid, and the function returns True.
            Select Case dmSelected

#Region "Employees"
                ' Employees: local users are compared with the QuickBooks employee list, first by
                ' stored link ID and then, optionally, by first, middle and last name.
                Case DataModule.Employee                                ' Employees

                    ' Shown before any work, so the message is visible while QuickBooks is
                    ' queried. subUpdateProgressWindow later reports local-row progress, and
                    ' funGetCancelStatus reads the window's cancel state.
                    clsProgress.subShowProgressWindow("Matching Employees...")

                    '---------------------------- Clear Table ----------------------------
                    If Not LinkedTables.Employee Is Nothing Then
                        ' Clear drops the rows but keeps the columns, so the NewRow calls below
                        ' still find FirstName, QBLinkID and the rest.
                        LinkedTables.Employee.Clear()
                    End If

                    ' Local-only rows from a previous run are removed so the unmatched list is
                    ' rebuilt from scratch.
                    If Not AOTables.Employee Is Nothing Then
                        AOTables.Employee.Clear()
                    End If

                    ' All three tables are cleared together; otherwise rows from an earlier run of
                    ' the same kind would sit beside the new ones.
                    If Not QBTables.Employee Is Nothing Then
                        QBTables.Employee.Clear()
                    End If
                    ' Lets pending window messages run, so the progress window paints and grids
                    ' still bound to the just-cleared tables redraw before the QuickBooks request
                    ' holds the UI thread.
                    System.Windows.Forms.Application.DoEvents()
                    '--------------------- Create Request and Data Set -------------------
                    ' Request employees
                    Dim qbEmployeeList As QBFC5Lib.IEmployeeRetList

                    ' The whole employee list is fetched at once and held in memory; every later
                    ' pass walks it by index with GetAt.
                    qbEmployeeList = funGetEmployees()

                    ' When the helper returns Nothing, the local query is not run. The three
                    ' cleared tables stay empty, and control goes straight to closing the progress
                    ' window and binding the empty tables.
                    If Not qbEmployeeList Is Nothing Then

                        ' The vendor case uses this same list with IN, while this query uses NOT
                        ' IN plus an IS NULL test, so each contact falls on one side only. The IS
                        ' NULL branch is needed because NOT IN on a null contact_type is never
                        ' true in SQL.
                        sUserType = clsProcs.gf_GetConTypes()
                        ' The LEFT JOIN on a mailing_flag = 1 address keeps users without such an
                        ' address, with null name columns. The CASE yields 1 for status 'Active'
                        ' and 0 for anything else, a null status included. Users whose logon is
                        ' 'FromQB' or 'QBExpense' are left out.
                        sSQL = "SELECT [user_table].user_id As EmployeeID, " & _
                                "address.first_name as EmpFName, " & _
                                "address.middle_initial as EmpMI, " & _
                                "address.last_name as EmpLName, " & _
                                "[user_table].QBLinkID, " & _
                                "CASE WHEN status = 'Active' THEN 1 ELSE 0 END As IsActive " & _
                               "From ([user_table] INNER JOIN Contact ON [user_table].contact_id = Contact.contact_id) LEFT JOIN address " & _
                                "ON contact.contact_id=address.contact_id AND mailing_flag = 1 " & _
                                "WHERE (contact_type NOT IN (" & sUserType & ") OR Contact_type IS NULL) AND (user_table.user_logon<>'FromQB' AND user_table.user_logon<>'QBExpense')"

                        ' Built on the shared connection; Fill opens a closed connection itself
                        ' and closes it again afterwards, and leaves an already open one open.
                        daUserData = New OleDb.OleDbDataAdapter(sSQL, [Global].Connection)
                        ' dtData gets the aliased columns EmployeeID, EmpFName, EmpMI, EmpLName,
                        ' QBLinkID and IsActive, which are the names the loops below read.
                        daUserData.Fill(dtData)

                        ' Example: 25 rows give lRowMax = 24, so the loop runs from 0 to 24; no
                        ' rows give -1.
                        lRowMax = dtData.Rows.Count - 1

                        ' With no local employees, only the message appears. Matching and the
                        ' QuickBooks-only pass both sit in the Else, so QBTables.Employee stays
                        ' empty even when QuickBooks has employees.
                        If lRowMax < 0 Then
                            MessageBox.Show("There are no Employees" & vbCr & _
                                    "in the " & gs_AppName & " data file.", gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            ' For each local row the QuickBooks list is scanned in full, so work
                            ' grows with local count times QuickBooks count. For example, 300
                            ' users and 800 QuickBooks employees mean up to 240,000 GetAt calls in
                            ' one pass.
                            For lRow = 0 To lRowMax
                                ' A cancel ends the row loop. The grids are still bound afterwards
                                ' and show whatever rows were added up to that point.
                                If clsProgress.funGetCancelStatus() = True Then Exit For
                                ' Reports a 1-based position against the row count; the third of
                                ' 40 rows shows as 3 of 40. Only this loop updates progress, not
                                ' the QuickBooks-only pass.
                                clsProgress.subUpdateProgressWindow(lRow + 1, lRowMax + 1)
                                ' Cleared for every row so a match on the previous row cannot
                                ' carry over.
                                bFound = False
                                ' Appending an empty string turns a DBNull link into an empty
                                ' string, so both a null and a blank stored link skip the ID scan.
                                If dtData.Rows(lRow).Item("QBLinkID") & "" <> "" Then                     ' If row is already linked do not check unliked rows
                                    sQBLinkID = dtData.Rows(lRow).Item("QBLinkID") & ""                'For speed sake, create some cache variables
                                    ' Looks for the QuickBooks employee whose ListID equals the
                                    ' stored link; the first match ends the scan.
                                    For lRowQB = 0 To qbEmployeeList.Count - 1
                                        ' A cancel also stops this inner scan. bFound is then
                                        ' still False, the auto-match scan exits at its own first
                                        ' check, and the current row is added to the local-only
                                        ' table before the outer loop stops.
                                        If clsProgress.funGetCancelStatus() = True Then Exit For
                                        Dim Employee As IEmployeeRet = qbEmployeeList.GetAt(lRowQB)
                                        ' Exact string equality on ListID, the key QuickBooks
                                        ' gives list records.
                                        If sQBLinkID = Employee.ListID.GetValue Then
                                            ' A linked row holds the local fields and the
                                            ' QuickBooks fields together, so the grid shows both
                                            ' sides on one line.
                                            drLinked = LinkedTables.Employee.NewRow()
                                            With drLinked
                                                .Item("EmployeeID") = dtData.Rows(lRow).Item("EmployeeID")
                                                .Item("FirstName") = dtData.Rows(lRow).Item("EmpFName")
                                                .Item("MiddleName") = dtData.Rows(lRow).Item("EmpMI")
                                                .Item("LastName") = dtData.Rows(lRow).Item("EmpLName")
                                                ' isActive is the 1 or 0 produced by the CASE in the
                                                ' query.
                                                .Item("isActive") = dtData.Rows(lRow).Item("isActive")
                                                ' QBFC returns Nothing for a field the employee
                                                ' record lacks; such a column is simply not assigned
                                                ' and keeps whatever the new row holds by default.
                                                If Employee.FirstName IsNot Nothing Then .Item("QBFirstName") = Employee.FirstName.GetValue
                                                If Employee.MiddleName IsNot Nothing Then .Item("QBMiddleName") = Employee.MiddleName.GetValue
                                                If Employee.LastName IsNot Nothing Then .Item("QBLastName") = Employee.LastName.GetValue
                                                .Item("QBLinkID") = Employee.ListID.GetValue
                                                ' The QuickBooks active state goes to isQBActive,
                                                ' next to the local isActive, so the grid can show
                                                ' both states.
                                                .Item("isQBActive") = Employee.IsActive.GetValue
                                            End With
                                            LinkedTables.Employee.Rows.Add(drLinked)
                                            bFound = True
                                            ' Leaves the scan after the first matching ListID;
                                            ' bFound = True keeps the row out of auto-match and
                                            ' out of the local-only table.
                                            Exit For
                                        End If
                                    Next lRowQB
                                End If
                                ' Auto-match depends on the main form's AutoMatch flag, read once
                                ' per row; when it is off, every unpaired row goes straight to the
                                ' local-only table.
                                If frmMainQBLink.DefInstance.AutoMatch = True Then
                                    ' bFound is also False when a stored link matched no
                                    ' QuickBooks employee, so such a row is auto-matched too, and
                                    ' a name match replaces its stored link.
                                    If bFound = False Then
                                        For lRowQB = 0 To qbEmployeeList.Count - 1
                                            If clsProgress.funGetCancelStatus() = True Then Exit For
                                            Dim Employee As IEmployeeRet = qbEmployeeList.GetAt(lRowQB)
                                            ' Absent QuickBooks name parts become empty strings so
                                            ' they compare equal to local nulls; for example, no
                                            ' middle name on either side gives "" = "".
                                            If Employee.FirstName Is Nothing Then sFName = "" Else sFName = Employee.FirstName.GetValue
                                            If Employee.MiddleName Is Nothing Then sMI = "" Else sMI = Employee.MiddleName.GetValue
                                            If Employee.LastName Is Nothing Then sLName = "" Else sLName = Employee.LastName.GetValue
                                            ' All three name parts must be equal, and
                                            ' funIsAlredyLinked must report the QuickBooks
                                            ' employee as not linked. AndAlso evaluates left to
                                            ' right, so that helper is called only once the names
                                            ' agree. The first QuickBooks employee that passes
                                            ' wins.
                                            If dtData.Rows(lRow).Item("EmpFName") & "" = sFName AndAlso _
                                                dtData.Rows(lRow).Item("EmpLName") & "" = sLName AndAlso _
                                                 dtData.Rows(lRow).Item("EmpMI") & "" = sMI AndAlso _
                                                funIsAlredyLinked("Employee", Employee.ListID.GetValue) = False Then
                                                ' Single quotes in both values are doubled for the
                                                ' SQL literals; an ID ab'c is written as 'ab''c'.
                                                sSQL = "UPDATE Employee SET QBLinkID = '" & _
                                                    Employee.ListID.GetValue.Replace("'", "''") & "' WHERE EmployeeID = '" & _
                                                    CStr(dtData.Rows(lRow).Item("EmployeeID") & "").Replace("'", "''") & "'"
                                                ' The link is written at once, one statement per
                                                ' match. This method opens no transaction, so a
                                                ' later cancel or exception does not undo links
                                                ' already written.
                                                clsProcs.funExecuteQuery(sSQL)
                                                ' This row fills fewer columns than the stored-link
                                                ' row: isActive and isQBActive are not assigned
                                                ' here.
                                                drLinked = LinkedTables.Employee.NewRow()
                                                With drLinked
                                                    .Item("EmployeeID") = dtData.Rows(lRow).Item("EmployeeID")
                                                    .Item("FirstName") = dtData.Rows(lRow).Item("EmpFName")
                                                    .Item("MiddleName") = dtData.Rows(lRow).Item("EmpMI")
                                                    .Item("LastName") = dtData.Rows(lRow).Item("EmpLName")
                                                    If Employee.FirstName IsNot Nothing Then .Item("QBFirstName") = Employee.FirstName.GetValue
                                                    If Employee.MiddleName IsNot Nothing Then .Item("QBMiddleName") = Employee.MiddleName.GetValue
                                                    If Employee.LastName IsNot Nothing Then .Item("QBLastName") = Employee.LastName.GetValue
                                                    .Item("QBLinkID") = Employee.ListID.GetValue
                                                End With
                                                ' Added to the linked table before the
                                                ' QuickBooks-only pass runs, so that pass treats
                                                ' this employee as linked.
                                                LinkedTables.Employee.Rows.Add(drLinked)
                                                bFound = True
                                                Exit For
                                            End If
                                        Next lRowQB
                                    End If
                                End If
                                ' A row with no partner from either pass is a local-only record.
                                If bFound = False Then
                                    drLinked = AOTables.Employee.NewRow()
                                    With drLinked
                                        .Item("EmployeeID") = dtData.Rows(lRow).Item("EmployeeID")
                                        .Item("FirstName") = dtData.Rows(lRow).Item("EmpFName")
                                        .Item("MiddleName") = dtData.Rows(lRow).Item("EmpMI")
                                        .Item("LastName") = dtData.Rows(lRow).Item("EmpLName")
                                        .Item("isActive") = dtData.Rows(lRow).Item("isActive")
                                    End With
                                    AOTables.Employee.Rows.Add(drLinked)
                                End If
                            Next lRow

                            '+++++++++++++++++++++++++ Match Records in QuickBooks and WELLEZA +++++++++++++++++++++++++
                            For lRowQB = 0 To qbEmployeeList.Count - 1
                                ' Third pass: the QuickBooks employees are walked once more, and a
                                ' cancel here leaves the QuickBooks-only table partly filled.
                                If clsProgress.funGetCancelStatus() = True Then Exit For
                                Dim Employee As IEmployeeRet = qbEmployeeList.GetAt(lRowQB)

                                ' A QuickBooks employee counts as unlinked when no linked row
                                ' carries its ListID. The linked table holds only pairings made or
                                ' confirmed in this run, so this also lists QuickBooks records
                                ' whose stored local partner was not loaded.
                                Dim aryRow() As DataRow = LinkedTables.Employee.Select("QBLinkID='" & Employee.ListID.GetValue & "'")
                                ' Select returns an empty array, not Nothing, when no row matches,
                                ' so Length <= 0 is the unlinked case.
                                If aryRow.Length <= 0 Then
                                    drLinked = QBTables.Employee.NewRow()
                                    With drLinked
                                        If Employee.FirstName IsNot Nothing Then .Item("QBFirstName") = Employee.FirstName.GetValue
                                        If Employee.MiddleName IsNot Nothing Then .Item("QBMiddleName") = Employee.MiddleName.GetValue
                                        If Employee.LastName IsNot Nothing Then .Item("QBLastName") = Employee.LastName.GetValue
                                        .Item("QBLinkID") = Employee.ListID.GetValue
                                        ' In this table the QuickBooks active state sits in a
                                        ' column named isActive, not isQBActive as in the linked
                                        ' table.
                                        .Item("isActive") = Employee.IsActive.GetValue
                                    End With
                                    QBTables.Employee.Rows.Add(drLinked)
                                End If

                            Next lRowQB

                        End If
                    End If

                    ' Closed after all three passes and before binding; an exception earlier in
                    ' the case jumps past this call.
                    clsProgress.subCloseProgressWindow()                            'Close Progress Window

                    '----------------------------- Bind Data Grid -----------------------------
                    grdLinked.DataSource = Nothing
                    grdBQUnLinked.DataSource = Nothing
                    grdQuickBooksUnLinked.DataSource = Nothing

                    ' Each grid is first given Nothing and then the table, so it drops its old
                    ' binding even when the same table object is assigned again. The tables are
                    ' bound even when a pass was cancelled or the QuickBooks list was Nothing.
                    grdLinked.DataSource = LinkedTables.Employee
                    grdBQUnLinked.DataSource = AOTables.Employee
                    grdQuickBooksUnLinked.DataSource = QBTables.Employee

#End Region

#Region "Clients"
                ' Clients: top-level QuickBooks customers, those with Sublevel 0, are compared
                ' with local contacts that have a billing address, first by stored link and then
                ' by company and name.
                Case DataModule.Client                                            'Customers

                    ' Same progress window as the other cases; its cancel flag is polled in every
                    ' loop below.
                    clsProgress.subShowProgressWindow("Matching Clients/Customers...")

                    '---------------------------- Clear Table ----------------------------
                    If Not LinkedTables.Client Is Nothing Then
                        LinkedTables.Client.Clear()
                    End If

                    If Not AOTables.Client Is Nothing Then
                        AOTables.Client.Clear()
                    End If

                    If Not QBTables.Client Is Nothing Then
                        QBTables.Client.Clear()
                    End If
                    ' Lets the cleared grids and the progress window repaint before the customer
                    ' list is requested.
                    System.Windows.Forms.Application.DoEvents()
                    '--------------------- Create Request and Data Set -------------------
                    ' Request Customers

                    Dim qbCustomerList As QBFC5Lib.ICustomerRetList = funGetCustomers()

                    ' funGetCustomers returns customers and jobs together. This case keeps only
                    ' Sublevel 0 entries, while the project case calls the same helper and keeps
                    ' the rest.
                    If Not qbCustomerList Is Nothing Then
                        ' The INNER JOIN with billing_flag = 1 drops contacts without a billing
                        ' address, and a contact with more than one such address appears once per
                        ' address. Contacts whose contact_name is null or empty are excluded.
                        sSQL = "SELECT contact.contact_id As ClientID, " & _
                                "contact_name As ClientName, " & _
                                "address.first_name As ClientFName, " & _
                                "address.middle_initial As ClientMI, " & _
                                "address.last_name As ClientLName, " & _
                                "contact.company_name As ClientCompany, " & _
                                "contact.QBLinkID " & _
                             "From Contact INNER JOIN address ON contact.contact_id=address.contact_id " & _
                             "WHERE contact_name IS NOT NULL AND contact_name <> '' AND address.billing_flag = 1 "

                        daUserData = New OleDb.OleDbDataAdapter(sSQL, [Global].Connection)
                        daUserData.Fill(dtData)
                        lRowMax = dtData.Rows.Count - 1

                        ' No local contacts means no client is compared, and QBTables.Client stays
                        ' empty as well.
                        If lRowMax < 0 Then
                            MessageBox.Show("There are no Clients" & vbCr & _
                                    "in the " & gs_AppName & " data file.", gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            ' Same three-pass shape as employees, with a Sublevel filter added to
                            ' every QuickBooks scan.
                            For lRow = 0 To lRowMax
                                If clsProgress.funGetCancelStatus() = True Then Exit For
                                clsProgress.subUpdateProgressWindow(lRow + 1, lRowMax + 1)
                                bFound = False
                                If dtData.Rows(lRow).Item("QBLinkID") & "" <> "" Then                           ' If row is already linked do not check unliked rows
                                    sQBLinkID = dtData.Rows(lRow).Item("QBLinkID") & ""                       'For speed sake, create some cache variables
                                    For lRowQB = 0 To qbCustomerList.Count - 1
                                        If clsProgress.funGetCancelStatus() = True Then Exit For
                                        Dim Customer As ICustomerRet = qbCustomerList.GetAt(lRowQB)
                                        ' Sublevel 0 marks a top-level customer. Jobs under a
                                        ' customer have Sublevel 1 or more and belong to the
                                        ' project case, so a stored link pointing at a job is not
                                        ' found here.
                                        If Customer.Sublevel.GetValue = 0 Then
                                            ' The first top-level customer with the stored ListID
                                            ' becomes the linked partner.
                                            If sQBLinkID = Customer.ListID.GetValue Then                        ' Find matching accounts
                                                drLinked = LinkedTables.Client.NewRow()
                                                With drLinked
                                                    .Item("ClientID") = dtData.Rows(lRow).Item("ClientID")
                                                    .Item("FirstName") = dtData.Rows(lRow).Item("ClientFName")
                                                    .Item("MiddleName") = dtData.Rows(lRow).Item("ClientMI")
                                                    .Item("LastName") = dtData.Rows(lRow).Item("ClientLName")
                                                    .Item("Company") = dtData.Rows(lRow).Item("ClientCompany")
                                                    ' QBName holds the customer's Name field, kept in
                                                    ' addition to the company and person name parts.
                                                    If Customer.Name IsNot Nothing Then .Item("QBName") = Customer.Name.GetValue
                                                    If Customer.FirstName IsNot Nothing Then .Item("QBFirstName") = Customer.FirstName.GetValue
                                                    If Customer.MiddleName IsNot Nothing Then .Item("QBMiddleName") = Customer.MiddleName.GetValue
                                                    If Customer.LastName IsNot Nothing Then .Item("QBLastName") = Customer.LastName.GetValue
                                                    If Customer.CompanyName IsNot Nothing Then .Item("QBCompany") = Customer.CompanyName.GetValue
                                                    .Item("QBLinkID") = Customer.ListID.GetValue
                                                End With
                                                LinkedTables.Client.Rows.Add(drLinked)
                                                bFound = True
                                                ' Ends the scan at the first match, so later
                                                ' customers with the same ListID are never looked
                                                ' at.
                                                Exit For
                                            End If
                                        End If
                                    Next lRowQB
                                End If
                                ' Auto-match runs only for rows still unpaired, including rows
                                ' whose stored link pointed at no top-level customer.
                                If frmMainQBLink.DefInstance.AutoMatch = True Then
                                    If bFound = False Then
                                        For lRowQB = 0 To qbCustomerList.Count - 1
                                            If clsProgress.funGetCancelStatus() = True Then Exit For
                                            Dim Customer As ICustomerRet = qbCustomerList.GetAt(lRowQB)
                                            If Customer.Sublevel.GetValue = 0 Then
                                                ' Company and the three name parts are read into
                                                ' strings, empty when QBFC returns Nothing, so a
                                                ' customer with no company can match a local contact
                                                ' whose company is null.
                                                If Customer.CompanyName Is Nothing Then sCo = "" Else sCo = Customer.CompanyName.GetValue
                                                If Customer.FirstName Is Nothing Then sFName = "" Else sFName = Customer.FirstName.GetValue
                                                If Customer.MiddleName Is Nothing Then sMI = "" Else sMI = Customer.MiddleName.GetValue
                                                If Customer.LastName Is Nothing Then sLName = "" Else sLName = Customer.LastName.GetValue
                                                ' All four parts must agree exactly: company, first,
                                                ' last and middle initial. A local Jane, Q, Doe of
                                                ' Acme matches only a customer with the same four
                                                ' values. The customer's Name field is not part of
                                                ' the test.
                                                If dtData.Rows(lRow).Item("ClientCompany") & "" = sCo AndAlso _
                                                    dtData.Rows(lRow).Item("ClientFName") & "" = sFName AndAlso _
                                                    dtData.Rows(lRow).Item("ClientLName") & "" = sLName AndAlso _
                                                     dtData.Rows(lRow).Item("ClientMI") & "" = sMI AndAlso _
                                                    funIsAlredyLinked("Client", Customer.ListID.GetValue) = False Then
                                                    ' Quotes are doubled as in the other cases; the row
                                                    ' is identified by the ClientID value, which was
                                                    ' loaded from contact_id.
                                                    sSQL = "UPDATE Client SET QBLinkID = '" & _
                                                        Customer.ListID.GetValue.Replace("'", "''") & "' WHERE ClientID = '" & _
                                                        CStr(dtData.Rows(lRow).Item("ClientID") & "").Replace("'", "''") & "'"
                                                    ' Written immediately, so the link stays even if a
                                                    ' later step of this run fails.
                                                    clsProcs.funExecuteQuery(sSQL)
                                                    drLinked = LinkedTables.Client.NewRow()
                                                    With drLinked
                                                        .Item("ClientID") = dtData.Rows(lRow).Item("ClientID")
                                                        .Item("FirstName") = dtData.Rows(lRow).Item("ClientFName")
                                                        .Item("MiddleName") = dtData.Rows(lRow).Item("ClientMI")
                                                        .Item("LastName") = dtData.Rows(lRow).Item("ClientLName")
                                                        .Item("Company") = dtData.Rows(lRow).Item("ClientCompany")
                                                        If Customer.Name IsNot Nothing Then .Item("QBName") = Customer.Name.GetValue
                                                        If Customer.FirstName IsNot Nothing Then .Item("QBFirstName") = Customer.FirstName.GetValue
                                                        If Customer.MiddleName IsNot Nothing Then .Item("QBMiddleName") = Customer.MiddleName.GetValue
                                                        If Customer.LastName IsNot Nothing Then .Item("QBLastName") = Customer.LastName.GetValue
                                                        If Customer.CompanyName IsNot Nothing Then .Item("QBCompany") = Customer.CompanyName.GetValue
                                                        .Item("QBLinkID") = Customer.ListID.GetValue
                                                    End With
                                                    ' Added before the QuickBooks-only pass, so this
                                                    ' customer will not also be listed as
                                                    ' QuickBooks-only.
                                                    LinkedTables.Client.Rows.Add(drLinked)
                                                    bFound = True
                                                    Exit For
                                                End If
                                            End If
                                        Next lRowQB
                                    End If
                                End If
                                ' Contacts with no link after both passes go to the local-only
                                ' table.
                                If bFound = False Then
                                    drLinked = AOTables.Client.NewRow()
                                    With drLinked
                                        .Item("ClientID") = dtData.Rows(lRow).Item("ClientID")
                                        .Item("FirstName") = dtData.Rows(lRow).Item("ClientFName")
                                        .Item("MiddleName") = dtData.Rows(lRow).Item("ClientMI")
                                        .Item("LastName") = dtData.Rows(lRow).Item("ClientLName")
                                        .Item("Company") = dtData.Rows(lRow).Item("ClientCompany")
                                    End With
                                    AOTables.Client.Rows.Add(drLinked)
                                End If
                            Next lRow

                            '+++++++++++++++++++++++++ Match Records in QuickBooks and WELLEZA +++++++++++++++++++++++++
                            For lRowQB = 0 To qbCustomerList.Count - 1
                                ' A cancel here stops filling the QuickBooks-only table part way.
                                If clsProgress.funGetCancelStatus() = True Then Exit For
                                Dim Customer As ICustomerRet = qbCustomerList.GetAt(lRowQB)
                                ' Jobs are skipped here too, so a QuickBooks job never appears in
                                ' the client QuickBooks-only grid.
                                If Customer.Sublevel.GetValue = 0 Then
                                    ' Finds any linked row carrying this customer's ListID; none
                                    ' means the customer is listed as QuickBooks-only.
                                    Dim aryRow() As DataRow = LinkedTables.Client.Select("QBLinkID='" & Customer.ListID.GetValue & "'")
                                    If aryRow.Length <= 0 Then
                                        drLinked = QBTables.Client.NewRow()
                                        With drLinked
                                            If Customer.Name IsNot Nothing Then .Item("QBName") = Customer.Name.GetValue
                                            If Customer.FirstName IsNot Nothing Then .Item("QBFirstName") = Customer.FirstName.GetValue
                                            If Customer.MiddleName IsNot Nothing Then .Item("QBMiddleName") = Customer.MiddleName.GetValue
                                            If Customer.LastName IsNot Nothing Then .Item("QBLastName") = Customer.LastName.GetValue
                                            If Customer.CompanyName IsNot Nothing Then .Item("QBCompany") = Customer.CompanyName.GetValue
                                            .Item("QBLinkID") = Customer.ListID.GetValue
                                        End With
                                        QBTables.Client.Rows.Add(drLinked)
                                    End If
                                End If
                            Next lRowQB

                        End If
                    End If

                    ' Closed before binding, as in every case; an exception in this case jumps
                    ' past it.
                    clsProgress.subCloseProgressWindow()                            'Close Progress Window

                    '----------------------------- Bind Data Grid -----------------------------

                    grdLinked.DataSource = Nothing
                    grdBQUnLinked.DataSource = Nothing
                    grdQuickBooksUnLinked.DataSource = Nothing

                    ' Cleared tables are bound even when the customer list was Nothing, so stale
                    ' client rows from a previous call are not shown.
                    grdLinked.DataSource = LinkedTables.Client
                    grdBQUnLinked.DataSource = AOTables.Client
                    grdQuickBooksUnLinked.DataSource = QBTables.Client
#End Region

#Region "Projects"
                ' Projects and phases: both local kinds are compared with QuickBooks jobs, the
                ' customer entries whose Sublevel is above 0.
                Case DataModule.Project                                            'Projects/Phases

                    clsProgress.subShowProgressWindow("Matching Projects/Jobs...")

                    '---------------------------- Clear Table ----------------------------
                    If Not LinkedTables.Project Is Nothing Then
                        LinkedTables.Project.Clear()
                    End If

                    If Not AOTables.Project Is Nothing Then
                        AOTables.Project.Clear()
                    End If

                    If Not QBTables.Project Is Nothing Then
                        QBTables.Project.Clear()
                    End If
                    System.Windows.Forms.Application.DoEvents()
                    '--------------------- Create Request and Data Set -------------------
                    ' Request Jobs/Projects

                    Dim qbCustomerList As QBFC5Lib.ICustomerRetList = funGetCustomers()

                    ' This is the same customer list the client case reads, fetched again by its
                    ' own call.
                    If Not qbCustomerList Is Nothing Then               ' if we have any data to process

                        ' First half of the query: one row per non-template project, with its
                        ' contact's company and name fields, isPhase 0, and isActive 1 only for
                        ' status 'Active'. Project and Contact are joined in the WHERE clause, so
                        ' a project without a matching contact is dropped.
                        sSQL = "SELECT project_id As ProjectID, " & _
                                    "Project_name As ProjectName, " & _
                                    "project_number, " & _
                                    "company_name As ClientCompany, " & _
                                    "first_name As ClientFName, " & _
                                    "middle_initial As ClientMI, " & _
                                    "last_name As ClientLName, " & _
                                    "Project.QBLinkID AS ProjQBLinkID, " & _
                                    "Project.contact_id As ClientID, " & _
                                    "contact_name As AOClient, " & _
                                    "0 As isPhase, CASE WHEN status = 'Active' THEN 1 ELSE 0 END As isActive " & _
                                "FROM Project, Contact " & _
                                "WHERE Project.Contact_ID = Contact.contact_id AND status<>'Template'"         '---------- Query ----------
                        ' UNION, not UNION ALL, so rows identical in every column appear once;
                        ' project and phase rows differ in isPhase and so never merge with each
                        ' other.
                        sSQL = sSQL & " UNION "
                        ' Second half: one row per phase of a non-template project, with the phase
                        ' ID in the ProjectID column and isPhase 1. A phase is active only when
                        ' its project is 'Active', and then takes flag_active. An active project
                        ' with flag_active 0 gives 0, and any other project status gives 0
                        ' whatever the flag.
                        sSQL = sSQL & "SELECT project_phase_id As ProjectID, " & _
                                    "Phase_name As ProjectName, " & _
                                    "project_number, " & _
                                    "company_name As ClientCompany, " & _
                                    "first_name As ClientFName, " & _
                                    "middle_initial As ClientMI, " & _
                                    "last_name As ClientLName, " & _
                                    "Project_Phase.QBLinkID AS ProjQBLinkID, " & _
                                    "Project.contact_id As ClientID, " & _
                                    "contact_name As AOClient, " & _
                                    "1 As isPhase, CASE WHEN Project.status = 'Active' THEN flag_active ELSE 0 END As isActive " & _
                                "FROM Project INNER JOIN Project_Phase ON Project.Project_id=Project_Phase.Project_id, Contact " & _
                                "WHERE Project.Contact_ID = Contact.contact_id AND Project.status<>'Template'"         '---------- Query ----------

                        daUserData = New OleDb.OleDbDataAdapter(sSQL, [Global].Connection)        'Create Data Adapter
                        daUserData.Fill(dtData)                         'Fill Data Table from Data Adapter
                        lRowMax = dtData.Rows.Count - 1                 'Get Count of Rows returned
                        If lRowMax < 0 Then                             'If no data, display message
                            MessageBox.Show("There are no Projects" & vbCr & _
                                    "in the " & gs_AppName & " data file.", gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else                                            'Otherwise, Loop though rows
                            ' Projects and phases go through the same loop, so a phase is treated
                            ' as its own local record, distinct from its parent project.
                            For lRow = 0 To lRowMax                     'Start loop
                                If clsProgress.funGetCancelStatus() = True Then Exit For
                                clsProgress.subUpdateProgressWindow(lRow + 1, lRowMax + 1)              'Update Progress Bar

                                bFound = False
                                ' Projects and phases both store their link in ProjQBLinkID,
                                ' aliased from each table's own QBLinkID.
                                If dtData.Rows(lRow).Item("ProjQBLinkID") & "" <> "" Then                           ' If row is already linked do not check unliked rows
                                    sQBLinkID = dtData.Rows(lRow).Item("ProjQBLinkID") & ""                       'For speed sake, create some cache variables
                                    For lRowQB = 0 To qbCustomerList.Count - 1
                                        If clsProgress.funGetCancelStatus() = True Then Exit For
                                        Dim QBProj As ICustomerRet = qbCustomerList.GetAt(lRowQB)
                                        ' Only jobs are candidates; a stored link pointing at a
                                        ' top-level customer is not found here, and the row falls
                                        ' to auto-match or to the local-only table.
                                        If QBProj.Sublevel.GetValue > 0 Then
                                            If sQBLinkID = QBProj.ListID.GetValue Then                        ' Find matching accounts
                                                drLinked = LinkedTables.Project.NewRow()
                                                With drLinked
                                                    .Item("ProjectID") = dtData.Rows(lRow).Item("ProjectID")
                                                    .Item("Name") = dtData.Rows(lRow).Item("ProjectName")
                                                    .Item("Company") = dtData.Rows(lRow).Item("ClientCompany")
                                                    .Item("FirstName") = dtData.Rows(lRow).Item("ClientFName")
                                                    .Item("MiddleName") = dtData.Rows(lRow).Item("ClientMI")
                                                    .Item("LastName") = dtData.Rows(lRow).Item("ClientLName")
                                                    .Item("ClientID") = dtData.Rows(lRow).Item("ClientID")
                                                    ' AOClient carries the local contact_name, kept
                                                    ' beside the split name parts for display.
                                                    .Item("AOClient") = dtData.Rows(lRow).Item("AOClient")
                                                    .Item("isActive") = dtData.Rows(lRow).Item("isActive")
                                                    ' ProjectNumber and isActive are copied only into
                                                    ' this stored-link row and into the local-only row.
                                                    .Item("ProjectNumber") = dtData.Rows(lRow).Item("project_number")
                                                    If QBProj.Name IsNot Nothing Then .Item("QBName") = QBProj.Name.GetValue
                                                    If QBProj.CompanyName IsNot Nothing Then .Item("QBCompany") = QBProj.CompanyName.GetValue
                                                    If QBProj.FirstName IsNot Nothing Then .Item("QBFirstName") = QBProj.FirstName.GetValue
                                                    If QBProj.MiddleName IsNot Nothing Then .Item("QBMiddleName") = QBProj.MiddleName.GetValue
                                                    If QBProj.LastName IsNot Nothing Then .Item("QBLastName") = QBProj.LastName.GetValue
                                                    ' FullName is the job's full QuickBooks path, the
                                                    ' customer and job names joined by colons, shown as
                                                    ' QBCustomerName; Name holds only the job's own
                                                    ' name.
                                                    If QBProj.FullName IsNot Nothing Then .Item("QBCustomerName") = QBProj.FullName.GetValue
                                                    .Item("QBLinkID") = QBProj.ListID.GetValue
                                                    ' The QuickBooks active state of the job goes to
                                                    ' IsQBActive, beside the local isActive.
                                                    .Item("IsQBActive") = QBProj.IsActive.GetValue
                                                End With
                                                LinkedTables.Project.Rows.Add(drLinked)
                                                bFound = True
                                                Exit For
                                            End If
                                        End If
                                    Next lRowQB
                                End If
                                ' Unpaired projects and phases are auto-matched only when the main
                                ' form's AutoMatch flag is on.
                                If frmMainQBLink.DefInstance.AutoMatch = True Then
                                    If bFound = False Then
                                        For lRowQB = 0 To qbCustomerList.Count - 1
                                            If clsProgress.funGetCancelStatus() = True Then Exit For
                                            Dim QBProj As ICustomerRet = qbCustomerList.GetAt(lRowQB)
                                            ' Only jobs are compared, never top-level customers.
                                            If QBProj.Sublevel.GetValue > 0 Then
                                                ' The test below pairs ProjectName with the job's
                                                ' Name, and the client name parts with the job's
                                                ' first, middle and last names.
                                                If QBProj.Name Is Nothing Then sName = "" Else sName = QBProj.Name.GetValue
                                                ' First, middle and last names are read from the job
                                                ' itself, empty when absent; the local side of the
                                                ' test is the project's contact.
                                                If QBProj.FirstName Is Nothing Then sFName = "" Else sFName = QBProj.FirstName.GetValue
                                                If QBProj.MiddleName Is Nothing Then sMI = "" Else sMI = QBProj.MiddleName.GetValue
                                                If QBProj.LastName Is Nothing Then sLName = "" Else sLName = QBProj.LastName.GetValue
                                                ' The test pairs ProjectName with the job's Name,
                                                ' then first, last and middle initial. Company is
                                                ' read for display but not compared. Project
                                                ' 'Kitchen' of Jane Doe matches a job named
                                                ' 'Kitchen' whose own name fields say Jane Doe with
                                                ' the same middle initial.
                                                If dtData.Rows(lRow).Item("ProjectName") & "" = sName AndAlso _
                                                    dtData.Rows(lRow).Item("ClientFName") & "" = sFName AndAlso _
                                                    dtData.Rows(lRow).Item("ClientLName") & "" = sLName AndAlso _
                                                     dtData.Rows(lRow).Item("ClientMI") & "" = sMI AndAlso _
                                                    funIsAlredyLinked("Project", QBProj.ListID.GetValue) = False Then
                                                    ' This UPDATE is built for every match but replaced
                                                    ' below for phase rows, so only one of the two
                                                    ' statements runs.
                                                    sSQL = "UPDATE Project SET QBLinkID = '" & _
                                                        QBProj.ListID.GetValue.Replace("'", "''") & "' WHERE ProjectID = '" & _
                                                        CStr(dtData.Rows(lRow).Item("ProjectID") & "").Replace("'", "''") & "'"
                                                    ' A phase's link goes to its own table, by
                                                    ' project_phase_id, as Link stores it.
                                                    If dtData.Rows(lRow).Item("isPhase") = 1 Then sSQL = "UPDATE project_phase SET QBLinkID = '" & _
                                                        QBProj.ListID.GetValue.Replace("'", "''") & "' WHERE project_phase_id = '" & _
                                                        CStr(dtData.Rows(lRow).Item("ProjectID") & "").Replace("'", "''") & "'"
                                                    ' Runs at once, outside any transaction opened here,
                                                    ' so the link survives a later cancel.
                                                    clsProcs.funExecuteQuery(sSQL)
                                                    ' Unlike the stored-link row, this one does not fill
                                                    ' AOClient, isActive, ProjectNumber or IsQBActive.
                                                    drLinked = LinkedTables.Project.NewRow()
                                                    With drLinked
                                                        .Item("ProjectID") = dtData.Rows(lRow).Item("ProjectID")
                                                        .Item("Name") = dtData.Rows(lRow).Item("ProjectName")
                                                        .Item("Company") = dtData.Rows(lRow).Item("ClientCompany")
                                                        .Item("FirstName") = dtData.Rows(lRow).Item("ClientFName")
                                                        .Item("MiddleName") = dtData.Rows(lRow).Item("ClientMI")
                                                        .Item("LastName") = dtData.Rows(lRow).Item("ClientLName")
                                                        .Item("ClientID") = dtData.Rows(lRow).Item("ClientID")
                                                        If QBProj.Name IsNot Nothing Then .Item("QBName") = QBProj.Name.GetValue
                                                        If QBProj.CompanyName IsNot Nothing Then .Item("QBCompany") = QBProj.CompanyName.GetValue
                                                        If QBProj.FirstName IsNot Nothing Then .Item("QBFirstName") = QBProj.FirstName.GetValue
                                                        If QBProj.MiddleName IsNot Nothing Then .Item("QBMiddleName") = QBProj.MiddleName.GetValue
                                                        If QBProj.LastName IsNot Nothing Then .Item("QBLastName") = QBProj.LastName.GetValue
                                                        If QBProj.FullName IsNot Nothing Then .Item("QBCustomerName") = QBProj.FullName.GetValue
                                                        .Item("QBLinkID") = QBProj.ListID.GetValue
                                                    End With
                                                    ' Added to the same linked table as stored links, so
                                                    ' the QuickBooks-only pass sees this job as taken.
                                                    LinkedTables.Project.Rows.Add(drLinked)
                                                    bFound = True
                                                    Exit For
                                                End If
                                            End If
                                        Next lRowQB
                                    End If
                                End If
                                ' Projects and phases still unpaired are shown in the local-only
                                ' grid with their number and active state.
                                If bFound = False Then
                                    drLinked = AOTables.Project.NewRow()
                                    With drLinked
                                        .Item("ProjectID") = dtData.Rows(lRow).Item("ProjectID")
                                        .Item("Name") = dtData.Rows(lRow).Item("ProjectName")
                                        .Item("ProjectNumber") = dtData.Rows(lRow).Item("project_number")
                                        .Item("Company") = dtData.Rows(lRow).Item("ClientCompany")
                                        .Item("FirstName") = dtData.Rows(lRow).Item("ClientFName")
                                        .Item("MiddleName") = dtData.Rows(lRow).Item("ClientMI")
                                        .Item("LastName") = dtData.Rows(lRow).Item("ClientLName")
                                        .Item("ClientID") = dtData.Rows(lRow).Item("ClientID")
                                        .Item("isActive") = dtData.Rows(lRow).Item("isActive")
                                    End With
                                    AOTables.Project.Rows.Add(drLinked)
                                End If
                            Next lRow

                            '+++++++++++++++++++++++++ Match Records in QuickBooks and WELLEZA +++++++++++++++++++++++++

                            For lRowQB = 0 To qbCustomerList.Count - 1
                                ' A cancel leaves the QuickBooks-only job list incomplete.
                                If clsProgress.funGetCancelStatus() = True Then Exit For
                                Dim QBProj As ICustomerRet = qbCustomerList.GetAt(lRowQB)
                                ' Only jobs can be QuickBooks-only project rows; top-level
                                ' customers belong to the client case.
                                If QBProj.Sublevel.GetValue > 0 Then
                                    ' Phases and projects share the linked table, so a job linked
                                    ' to either counts as linked.
                                    Dim aryRow() As DataRow = LinkedTables.Project.Select("QBLinkID='" & QBProj.ListID.GetValue & "'")
                                    If aryRow.Length <= 0 Then
                                        drLinked = QBTables.Project.NewRow()
                                        With drLinked
                                            If QBProj.Name IsNot Nothing Then .Item("QBName") = QBProj.Name.GetValue
                                            If QBProj.CompanyName IsNot Nothing Then .Item("QBCompany") = QBProj.CompanyName.GetValue
                                            If QBProj.FirstName IsNot Nothing Then .Item("QBFirstName") = QBProj.FirstName.GetValue
                                            If QBProj.MiddleName IsNot Nothing Then .Item("QBMiddleName") = QBProj.MiddleName.GetValue
                                            If QBProj.LastName IsNot Nothing Then .Item("QBLastName") = QBProj.LastName.GetValue
                                            If QBProj.FullName IsNot Nothing Then .Item("QBCustomerName") = QBProj.FullName.GetValue
                                            .Item("QBLinkID") = QBProj.ListID.GetValue
                                            ' The job's QuickBooks active state goes to isActive
                                            ' in this table.
                                            .Item("isActive") = QBProj.IsActive.GetValue
                                        End With
                                        QBTables.Project.Rows.Add(drLinked)
                                    End If
                                End If
                            Next lRowQB
                        End If
                    End If

                    clsProgress.subCloseProgressWindow()                            'Close Progress Window

                    '----------------------------- Bind Data Grid -----------------------------
                    grdLinked.DataSource = Nothing
                    grdBQUnLinked.DataSource = Nothing
                    grdQuickBooksUnLinked.DataSource = Nothing

                    grdLinked.DataSource = LinkedTables.Project         'Linked Data
                    grdBQUnLinked.DataSource = AOTables.Project         'Application Data
                    grdQuickBooksUnLinked.DataSource = QBTables.Project 'QuickBooks Data

#End Region

#Region "Vendors"
                ' Vendors: contacts whose contact_type is in the gf_GetConTypes list are compared
                ' with QuickBooks vendors, first by stored QB_ID and then by first, middle and
                ' last name.
                Case DataModule.Vendor                                  'Vendors
                    clsProgress.subShowProgressWindow("Matching Vendors...")

                    '---------------------------- Clear Table ----------------------------
                    If Not LinkedTables.Vendor Is Nothing Then
                        LinkedTables.Vendor.Clear()
                    End If

                    If Not AOTables.Vendor Is Nothing Then
                        AOTables.Vendor.Clear()
                    End If

                    If Not QBTables.Vendor Is Nothing Then
                        QBTables.Vendor.Clear()
                    End If
                    System.Windows.Forms.Application.DoEvents()
                    '--------------------- Create Request and Data Set -------------------
                    'Send request
                    ' Request Vendors

                    Dim qbVendorList As QBFC5Lib.IVendorRetList = funGetVendors()

                    ' A Nothing vendor list skips the query, and the cleared tables are bound
                    ' empty.
                    If Not qbVendorList Is Nothing Then
                        ' Same type list as the employee case, used here with IN, so the two cases
                        ' see disjoint contact sets; a contact with a null contact_type never
                        ' shows here.
                        sUserType = clsProcs.gf_GetConTypes()
                        ' The contact ID is aliased EmployeeID, and the link comes from
                        ' contact.QB_ID aliased QBLinkID, so the loops read the same column names
                        ' as the employee case. The LEFT JOIN keeps vendors with no mailing
                        ' address, with null name columns.
                        sSQL = "SELECT [Contact].contact_id As EmployeeID," & _
                                        "[Contact].company_name as Company, " & _
                                        "address.first_name as EmpFName, " & _
                                        "address.middle_initial as EmpMI, " & _
                                        "address.last_name as EmpLName, " & _
                                        "QB_ID As QBLinkID  From " & _
                                "Contact LEFT JOIN address ON contact.contact_id=address.contact_id AND mailing_flag = 1 " & _
                                "WHERE contact_type IN (" & sUserType & ")"

                        daUserData = New OleDb.OleDbDataAdapter(sSQL, [Global].Connection)
                        daUserData.Fill(dtData)

                        lRowMax = dtData.Rows.Count - 1

                        ' No vendor contacts means only the message, and QBTables.Vendor stays
                        ' empty.
                        If lRowMax < 0 Then
                            MessageBox.Show("There are no Vendors" & vbCr & _
                                    "in the " & gs_AppName & " data file.", gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            For lRow = 0 To lRowMax
                                If clsProgress.funGetCancelStatus() = True Then Exit For
                                clsProgress.subUpdateProgressWindow(lRow + 1, lRowMax + 1)
                                bFound = False
                                ' A vendor's stored link lives in QB_ID rather than a QBLinkID
                                ' column; the alias hides that here, and the auto-match UPDATE
                                ' writes qb_id.
                                If dtData.Rows(lRow).Item("QBLinkID") & "" <> "" Then                     ' If row is already linked do not check unliked rows
                                    sQBLinkID = dtData.Rows(lRow).Item("QBLinkID") & ""                'For speed sake, create some cache variables
                                    For lRowQB = 0 To qbVendorList.Count - 1
                                        If clsProgress.funGetCancelStatus() = True Then Exit For
                                        Dim Vendor As IVendorRet = qbVendorList.GetAt(lRowQB)
                                        ' Vendors are list records, so the stored link is compared
                                        ' with ListID.
                                        If sQBLinkID = Vendor.ListID.GetValue Then
                                            drLinked = LinkedTables.Vendor.NewRow()
                                            With drLinked
                                                ' VendorID is the contact_id, read through the
                                                ' EmployeeID alias.
                                                .Item("VendorID") = dtData.Rows(lRow).Item("EmployeeID")
                                                .Item("Company") = dtData.Rows(lRow).Item("Company")
                                                .Item("FirstName") = dtData.Rows(lRow).Item("EmpFName")
                                                .Item("MiddleName") = dtData.Rows(lRow).Item("EmpMI")
                                                .Item("LastName") = dtData.Rows(lRow).Item("EmpLName")
                                                ' When both local first and last names are blank or
                                                ' null, the vendor's QuickBooks Name is shown as
                                                ' FirstName so the row is not nameless; ToString of
                                                ' DBNull gives an empty string. A company-only
                                                ' contact with no address therefore shows the
                                                ' QuickBooks vendor name there.
                                                If (dtData.Rows(lRow).Item("EmpFName").ToString.Trim = "") And (dtData.Rows(lRow).Item("EmpLName").ToString.Trim = "") Then
                                                    If (Not Vendor.Name Is Nothing) Then .Item("FirstName") = Vendor.Name.GetValue
                                                End If
                                                ' QBName is the vendor's Name field, shown alongside
                                                ' the QuickBooks name parts.
                                                If (Not Vendor.Name Is Nothing) Then .Item("QBName") = Vendor.Name.GetValue
                                                If (Not Vendor.FirstName Is Nothing) Then .Item("QBFirstName") = Vendor.FirstName.GetValue
                                                If (Not Vendor.MiddleName Is Nothing) Then .Item("QBMiddleName") = Vendor.MiddleName.GetValue
                                                If (Not Vendor.LastName Is Nothing) Then .Item("QBLastName") = Vendor.LastName.GetValue
                                                .Item("QBLinkID") = Vendor.ListID.GetValue
                                            End With
                                            LinkedTables.Vendor.Rows.Add(drLinked)
                                            bFound = True
                                            Exit For
                                        End If
                                    Next lRowQB
                                End If
                                ' Auto-match for vendors also depends on the main form's AutoMatch
                                ' flag.
                                If frmMainQBLink.DefInstance.AutoMatch = True Then
                                    If bFound = False Then
                                        For lRowQB = 0 To qbVendorList.Count - 1
                                            If clsProgress.funGetCancelStatus() = True Then Exit For
                                            Dim Vendor As IVendorRet = qbVendorList.GetAt(lRowQB)
                                            If Vendor.FirstName Is Nothing Then sFName = "" Else sFName = Vendor.FirstName.GetValue
                                            If Vendor.MiddleName Is Nothing Then sMI = "" Else sMI = Vendor.MiddleName.GetValue
                                            If Vendor.LastName Is Nothing Then sLName = "" Else sLName = Vendor.LastName.GetValue
                                            ' First, last and middle initial must be equal, and
                                            ' funIsAlredyLinked must report the vendor as not
                                            ' linked. The local Company column is not compared, so
                                            ' a contact with all three name parts null matches the
                                            ' first vendor whose first, middle and last names are
                                            ' all absent, whatever its company.
                                            If dtData.Rows(lRow).Item("EmpFName") & "" = sFName AndAlso _
                                                dtData.Rows(lRow).Item("EmpLName") & "" = sLName AndAlso _
                                                 dtData.Rows(lRow).Item("EmpMI") & "" = sMI AndAlso _
                                                funIsAlredyLinked("Vendor", Vendor.ListID.GetValue) = False Then
                                                ' The link is stored in contact.qb_id, keyed by
                                                ' contact_id, the column the query reads back as
                                                ' QBLinkID.
                                                sSQL = "UPDATE contact SET qb_id = '" & _
                                                    Vendor.ListID.GetValue.Replace("'", "''") & "' WHERE contact_id = '" & _
                                                    CStr(dtData.Rows(lRow).Item("EmployeeID") & "").Replace("'", "''") & "'"
                                                clsProcs.funExecuteQuery(sSQL)
                                                ' No Name fallback for FirstName is applied in this
                                                ' row.
                                                drLinked = LinkedTables.Vendor.NewRow()
                                                With drLinked
                                                    .Item("VendorID") = dtData.Rows(lRow).Item("EmployeeID")
                                                    .Item("Company") = dtData.Rows(lRow).Item("Company")
                                                    .Item("FirstName") = dtData.Rows(lRow).Item("EmpFName")
                                                    .Item("MiddleName") = dtData.Rows(lRow).Item("EmpMI")
                                                    .Item("LastName") = dtData.Rows(lRow).Item("EmpLName")
                                                    If Vendor.Name IsNot Nothing Then .Item("QBName") = Vendor.Name.GetValue
                                                    If Vendor.FirstName IsNot Nothing Then .Item("QBFirstName") = Vendor.FirstName.GetValue
                                                    If Vendor.MiddleName IsNot Nothing Then .Item("QBMiddleName") = Vendor.MiddleName.GetValue
                                                    If Vendor.LastName IsNot Nothing Then .Item("QBLastName") = Vendor.LastName.GetValue
                                                    .Item("QBLinkID") = Vendor.ListID.GetValue
                                                End With
                                                ' Added to the linked table before the
                                                ' QuickBooks-only pass, so this vendor is not also
                                                ' listed there.
                                                LinkedTables.Vendor.Rows.Add(drLinked)
                                                bFound = True
                                                Exit For
                                            End If
                                        Next lRowQB
                                    End If
                                End If
                                ' Vendor contacts with no partner go to the local-only table.
                                If bFound = False Then
                                    drLinked = AOTables.Vendor.NewRow()
                                    With drLinked
                                        .Item("VendorID") = dtData.Rows(lRow).Item("EmployeeID")
                                        .Item("Company") = dtData.Rows(lRow).Item("Company")
                                        .Item("FirstName") = dtData.Rows(lRow).Item("EmpFName")
                                        .Item("MiddleName") = dtData.Rows(lRow).Item("EmpMI")
                                        .Item("LastName") = dtData.Rows(lRow).Item("EmpLName")
                                    End With
                                    AOTables.Vendor.Rows.Add(drLinked)
                                End If
                            Next lRow

                            '+++++++++++++++++++++++++ Match Records in QuickBooks and WELLEZA +++++++++++++++++++++++++
                            For lRowQB = 0 To qbVendorList.Count - 1
                                ' A cancel leaves the QuickBooks-only vendor list incomplete.
                                If clsProgress.funGetCancelStatus() = True Then Exit For
                                Dim Vendor As IVendorRet = qbVendorList.GetAt(lRowQB)
                                ' A vendor is QuickBooks-only when no linked row carries its
                                ' ListID.
                                Dim aryRow() As DataRow = LinkedTables.Vendor.Select("QBLinkID='" & Vendor.ListID.GetValue & "'")
                                If aryRow.Length <= 0 Then
                                    drLinked = QBTables.Vendor.NewRow()
                                    With drLinked
                                        If Vendor.Name IsNot Nothing Then .Item("QBName") = Vendor.Name.GetValue
                                        If Vendor.FirstName IsNot Nothing Then .Item("QBFirstName") = Vendor.FirstName.GetValue
                                        If Vendor.MiddleName IsNot Nothing Then .Item("QBMiddleName") = Vendor.MiddleName.GetValue
                                        If Vendor.LastName IsNot Nothing Then .Item("QBLastName") = Vendor.LastName.GetValue
                                        .Item("QBLinkID") = Vendor.ListID.GetValue
                                    End With
                                    QBTables.Vendor.Rows.Add(drLinked)
                                End If
                            Next lRowQB

                        End If
                    End If

                    clsProgress.subCloseProgressWindow()                            'Close Progress Window

                    '----------------------------- Bind Data Grid -----------------------------

                    grdLinked.DataSource = Nothing
                    grdBQUnLinked.DataSource = Nothing
                    grdQuickBooksUnLinked.DataSource = Nothing

                    grdLinked.DataSource = LinkedTables.Vendor
                    grdBQUnLinked.DataSource = AOTables.Vendor
                    grdQuickBooksUnLinked.DataSource = QBTables.Vendor
#End Region

#Region "Activities"
                ' Activities: local job codes are compared with QuickBooks service items, by
                ' stored link and then by description against the item Name.
                Case DataModule.Activity                                'Activities/Service Items

                    clsProgress.subShowProgressWindow("Matching Job Codes/Service Items...")

                    '---------------------------- Clear Table ----------------------------
                    If Not LinkedTables.Activity Is Nothing Then
                        LinkedTables.Activity.Clear()
                    End If

                    If Not AOTables.Activity Is Nothing Then
                        AOTables.Activity.Clear()
                    End If

                    If Not QBTables.Activity Is Nothing Then
                        QBTables.Activity.Clear()
                    End If
                    System.Windows.Forms.Application.DoEvents()
                    '--------------------- Create Request and Data Set -------------------
                    ' Request Service Items's

                    Dim qbItemServiceList As QBFC5Lib.IItemServiceRetList = funGetActivities()

                    ' A Nothing service-item list skips the query entirely.
                    If Not qbItemServiceList Is Nothing Then
                        ' First half: every preference job code; a null active_flag counts as
                        ' active through ISNULL(..., 1).
                        sSQL = "SELECT pref_job_code_id As ActivityID, " & _
                                            "description As ActivityDescription, " & _
                                            "QBLinkID, " & _
                                            "ISNULL(active_flag, 1) As isActive " & _
                                "FROM pref_job_codes  "

                        ' UNION ALL keeps every row from both halves, duplicates included, and
                        ' skips the duplicate check UNION would run.
                        sSQL = sSQL & " UNION ALL "

                        ' Second half: project job codes whose pref_job_code_id is null, with a
                        ' null flag_active again counting as active. IDs from both tables share
                        ' the ActivityID column, so nothing in a row says which table it came
                        ' from.
                        sSQL = sSQL & "SELECT project_job_code_id as ActivityID, job_code_name as ActivityDescription, QBLinkID, ISNULL(flag_active, 1) As isActive FROM project_job_code " & _
                                        " WHERE pref_job_code_id is null  "

                        daUserData = New OleDb.OleDbDataAdapter(sSQL, [Global].Connection)
                        daUserData.Fill(dtData)

                        lRowMax = dtData.Rows.Count - 1

                        If lRowMax < 0 Then
                            MessageBox.Show("There are no Activities" & vbCr & _
                                    "in the " & gs_AppName & " data file.", gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            For lRow = 0 To lRowMax
                                If clsProgress.funGetCancelStatus() = True Then Exit For
                                clsProgress.subUpdateProgressWindow(lRow + 1, lRowMax + 1)
                                bFound = False
                                ' A blank or null stored link skips the ID scan, as in the other
                                ' cases.
                                If dtData.Rows(lRow).Item("QBLinkID") & "" <> "" Then                     ' If row is already linked do not check unliked rows
                                    sQBLinkID = dtData.Rows(lRow).Item("QBLinkID") & ""                'For speed sake, create some cache variables
                                    For lRowQB = 0 To qbItemServiceList.Count - 1
                                        If clsProgress.funGetCancelStatus() = True Then Exit For
                                        Dim ItemService As IItemServiceRet = qbItemServiceList.GetAt(lRowQB)
                                        ' Service items are list records, so the comparison is on
                                        ' ListID.
                                        If sQBLinkID = ItemService.ListID.GetValue Then
                                            drLinked = LinkedTables.Activity.NewRow()
                                            With drLinked
                                                .Item("ActivityID") = dtData.Rows(lRow).Item("ActivityID")
                                                .Item("Description") = dtData.Rows(lRow).Item("ActivityDescription")
                                                .Item("isActive") = dtData.Rows(lRow).Item("isActive")
                                                If ItemService.Name IsNot Nothing Then .Item("QBName") = ItemService.Name.GetValue
                                                .Item("QBLinkID") = ItemService.ListID.GetValue
                                                ' The service item's QuickBooks active state goes to
                                                ' isQBActive.
                                                .Item("isQBActive") = ItemService.IsActive.GetValue
                                            End With
                                            LinkedTables.Activity.Rows.Add(drLinked)
                                            bFound = True
                                            Exit For
                                        End If
                                    Next lRowQB
                                End If
                                ' Unpaired job codes are auto-matched only when the main form's
                                ' AutoMatch flag is on.
                                If frmMainQBLink.DefInstance.AutoMatch = True Then
                                    If bFound = False Then
                                        For lRowQB = 0 To qbItemServiceList.Count - 1
                                            If clsProgress.funGetCancelStatus() = True Then Exit For
                                            Dim ItemService As IItemServiceRet = qbItemServiceList.GetAt(lRowQB)
                                            ' Only the item Name is compared, empty when absent.
                                            If ItemService.Name Is Nothing Then sName = "" Else sName = ItemService.Name.GetValue
                                            ' The description must equal the service item's Name
                                            ' exactly, and the item must not already be linked.
                                            ' Description 'Design' matches an item named 'Design'
                                            ' but not one named 'Design Review'.
                                            If dtData.Rows(lRow).Item("ActivityDescription") & "" = sName AndAlso _
                                                    funIsAlredyLinked("Activity", ItemService.ListID.GetValue) = False Then
                                                ' The statement keys on ActivityID, the value loaded
                                                ' from either pref_job_code_id or
                                                ' project_job_code_id.
                                                sSQL = "UPDATE Activity SET QBLinkID = '" & _
                                                    ItemService.ListID.GetValue.Replace("'", "''") & "' WHERE ActivityID = '" & _
                                                    CStr(dtData.Rows(lRow).Item("ActivityID") & "").Replace("'", "''") & "'"
                                                ' Each match is written immediately, one statement
                                                ' per pairing.
                                                clsProcs.funExecuteQuery(sSQL)
                                                ' isActive and isQBActive are not set in this row.
                                                drLinked = LinkedTables.Activity.NewRow()
                                                With drLinked
                                                    .Item("ActivityID") = dtData.Rows(lRow).Item("ActivityID")
                                                    .Item("Description") = dtData.Rows(lRow).Item("ActivityDescription")
                                                    If ItemService.Name IsNot Nothing Then .Item("QBName") = ItemService.Name.GetValue
                                                    .Item("QBLinkID") = ItemService.ListID.GetValue
                                                End With
                                                LinkedTables.Activity.Rows.Add(drLinked)
                                                bFound = True
                                                Exit For
                                            End If
                                        Next lRowQB
                                    End If
                                End If
                                ' Unpaired job codes go to the local-only table with their active
                                ' flag.
                                If bFound = False Then
                                    drLinked = AOTables.Activity.NewRow()
                                    With drLinked
                                        .Item("ActivityID") = dtData.Rows(lRow).Item("ActivityID")
                                        .Item("Description") = dtData.Rows(lRow).Item("ActivityDescription")
                                        .Item("isActive") = dtData.Rows(lRow).Item("isActive")
                                    End With
                                    AOTables.Activity.Rows.Add(drLinked)
                                End If
                            Next lRow

                            '+++++++++++++++++++++++++ Match Records in QuickBooks and WELLEZA +++++++++++++++++++++++++
                            For lRowQB = 0 To qbItemServiceList.Count - 1
                                If clsProgress.funGetCancelStatus() = True Then Exit For
                                Dim ItemService As IItemServiceRet = qbItemServiceList.GetAt(lRowQB)
                                ' A service item no linked row claims is listed as
                                ' QuickBooks-only.
                                Dim aryRow() As DataRow = LinkedTables.Activity.Select("QBLinkID='" & ItemService.ListID.GetValue & "'")
                                If aryRow.Length <= 0 Then
                                    drLinked = QBTables.Activity.NewRow()
                                    With drLinked
                                        If ItemService.Name IsNot Nothing Then .Item("QBName") = ItemService.Name.GetValue
                                        .Item("QBLinkID") = ItemService.ListID.GetValue
                                        ' The item's QuickBooks active state goes to the isActive
                                        ' column of this table.
                                        .Item("isActive") = ItemService.IsActive.GetValue
                                    End With
                                    QBTables.Activity.Rows.Add(drLinked)
                                End If
                            Next lRowQB

                        End If
                    End If
                    clsProgress.subCloseProgressWindow()                            'Close Progress Window

                    '----------------------------- Bind Data Grid -----------------------------
                    grdLinked.DataSource = Nothing
                    grdBQUnLinked.DataSource = Nothing
                    grdQuickBooksUnLinked.DataSource = Nothing

                    grdLinked.DataSource = LinkedTables.Activity
                    grdBQUnLinked.DataSource = AOTables.Activity
                    grdQuickBooksUnLinked.DataSource = QBTables.Activity
#End Region

#Region "Expenses"
                ' Expenses: local account codes are compared with QuickBooks other-charge items,
                ' by stored link and then by code against the item Name.
                Case DataModule.Expense                             'Expenses/Other Charge Items
                    clsProgress.subShowProgressWindow("Matching Expense Codes/Other Charge Items...")

                    '---------------------------- Clear Table ----------------------------
                    If Not LinkedTables.Expense Is Nothing Then
                        LinkedTables.Expense.Clear()
                    End If

                    If Not AOTables.Expense Is Nothing Then
                        AOTables.Expense.Clear()
                    End If

                    If Not QBTables.Expense Is Nothing Then
                        QBTables.Expense.Clear()
                    End If
                    System.Windows.Forms.Application.DoEvents()
                    '--------------------- Create Request and Data Set -------------------
                    ' Request Other Charge Items
                    Dim qbOtherChargeItemList As QBFC5Lib.IItemOtherChargeRetList = funGetExpenseCodes()

                    ' A Nothing item list skips the query, and the cleared tables are bound empty.
                    If Not qbOtherChargeItemList Is Nothing Then

                        ' account_code_id is carried into every table as Account_Code_ID; code
                        ' becomes ExpID and name becomes ExpDescription. There is no WHERE clause,
                        ' so every account code is loaded.
                        sSQL = "SELECT account_code_id, " & _
                                        "code As ExpID, " & _
                                        "name As ExpDescription, " & _
                                        "QBLinkID " & _
                                    "FROM account_code"

                        '---------------------------- Query ----------------------------

                        daUserData = New OleDb.OleDbDataAdapter(sSQL, [Global].Connection)        'Create Data Adapter
                        daUserData.Fill(dtData)                                                 'Fill Data Table from Data Adapter
                        lRowMax = dtData.Rows.Count - 1                                         'Get Count of Rows returned

                        If lRowMax < 0 Then
                            MessageBox.Show("There are no Expense Codes" & vbCr & _
                                    "in the " & gs_AppName & " data file.", gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            For lRow = 0 To lRowMax
                                If clsProgress.funGetCancelStatus() = True Then Exit For
                                clsProgress.subUpdateProgressWindow(lRow + 1, lRowMax + 1)
                                bFound = False
                                ' A blank or null stored link sends the row straight to auto-match
                                ' or the local-only table.
                                If dtData.Rows(lRow).Item("QBLinkID") & "" <> "" Then                     ' If row is already linked do not check unliked rows
                                    sQBLinkID = dtData.Rows(lRow).Item("QBLinkID") & ""                'For speed sake, create some cache variables
                                    For lRowQB = 0 To qbOtherChargeItemList.Count - 1
                                        If clsProgress.funGetCancelStatus() = True Then Exit For
                                        Dim OtherItem As IItemOtherChargeRet = qbOtherChargeItemList.GetAt(lRowQB)
                                        ' Other-charge items are list records, so the comparison
                                        ' is on ListID.
                                        If sQBLinkID = OtherItem.ListID.GetValue Then
                                            drLinked = LinkedTables.Expense.NewRow()
                                            With drLinked
                                                ' The SQL column is account_code_id; the lookup
                                                ' still finds it because DataTable column names
                                                ' match case-insensitively when no two names differ
                                                ' only in case.
                                                .Item("Account_Code_ID") = dtData.Rows(lRow).Item("Account_Code_ID")
                                                ' ExpenseID shows the account code value (ExpID),
                                                ' not account_code_id.
                                                .Item("ExpenseID") = dtData.Rows(lRow).Item("ExpID")
                                                .Item("Description") = dtData.Rows(lRow).Item("ExpDescription")
                                                If OtherItem.Name IsNot Nothing Then .Item("QBName") = OtherItem.Name.GetValue
                                                .Item("QBLinkID") = OtherItem.ListID.GetValue
                                            End With
                                            LinkedTables.Expense.Rows.Add(drLinked)
                                            bFound = True
                                            Exit For
                                        End If
                                    Next lRowQB
                                End If
                                If frmMainQBLink.DefInstance.AutoMatch = True Then
                                    If bFound = False Then
                                        For lRowQB = 0 To qbOtherChargeItemList.Count - 1
                                            If clsProgress.funGetCancelStatus() = True Then Exit For
                                            Dim OtherItem As IItemOtherChargeRet = qbOtherChargeItemList.GetAt(lRowQB)
                                            If OtherItem.Name Is Nothing Then sName = "" Else sName = OtherItem.Name.GetValue
                                            ' The auto-match test compares the local code (ExpID),
                                            ' not the description, with the item Name; code
                                            ' 'MILEAGE' matches an item named 'MILEAGE'.
                                            If dtData.Rows(lRow).Item("ExpID") & "" = sName AndAlso _
                                                    funIsAlredyLinked("Expense", OtherItem.ListID.GetValue) = False Then
                                                ' Keyed by ExpID, the code value, rather than
                                                ' account_code_id.
                                                sSQL = "UPDATE Expense SET QBLinkID = '" & _
                                                    OtherItem.ListID.GetValue.Replace("'", "''") & "' WHERE ExpID = '" & _
                                                    CStr(dtData.Rows(lRow).Item("ExpID") & "").Replace("'", "''") & "'"
                                                clsProcs.funExecuteQuery(sSQL)
                                                drLinked = LinkedTables.Expense.NewRow()
                                                With drLinked
                                                    .Item("Account_Code_ID") = dtData.Rows(lRow).Item("Account_Code_ID")
                                                    .Item("ExpenseID") = dtData.Rows(lRow).Item("ExpID")
                                                    .Item("Description") = dtData.Rows(lRow).Item("ExpDescription")
                                                    If OtherItem.Name IsNot Nothing Then .Item("QBName") = OtherItem.Name.GetValue
                                                    .Item("QBLinkID") = OtherItem.ListID.GetValue
                                                End With
                                                ' Added before the QuickBooks-only pass, so this
                                                ' item is treated as linked there.
                                                LinkedTables.Expense.Rows.Add(drLinked)
                                                bFound = True
                                                Exit For
                                            End If
                                        Next lRowQB
                                    End If
                                End If
                                ' Account codes with no partner go to the local-only table.
                                If bFound = False Then
                                    drLinked = AOTables.Expense.NewRow()
                                    With drLinked
                                        .Item("Account_Code_Id") = dtData.Rows(lRow).Item("Account_Code_Id")
                                        .Item("ExpenseID") = dtData.Rows(lRow).Item("ExpID")
                                        .Item("Description") = dtData.Rows(lRow).Item("ExpDescription")
                                    End With
                                    AOTables.Expense.Rows.Add(drLinked)
                                End If
                            Next lRow

                            '+++++++++++++++++++++++++ Match Records in QuickBooks and WELLEZA +++++++++++++++++++++++++
                            For lRowQB = 0 To qbOtherChargeItemList.Count - 1
                                If clsProgress.funGetCancelStatus() = True Then Exit For
                                Dim OtherItem As IItemOtherChargeRet = qbOtherChargeItemList.GetAt(lRowQB)
                                ' An other-charge item no linked row claims is listed as
                                ' QuickBooks-only.
                                Dim aryRow() As DataRow = LinkedTables.Expense.Select("QBLinkID='" & OtherItem.ListID.GetValue & "'")
                                If aryRow.Length <= 0 Then
                                    drLinked = QBTables.Expense.NewRow()
                                    With drLinked
                                        If OtherItem.Name IsNot Nothing Then .Item("QBName") = OtherItem.Name.GetValue
                                        .Item("QBLinkID") = OtherItem.ListID.GetValue
                                    End With
                                    QBTables.Expense.Rows.Add(drLinked)
                                End If
                            Next lRowQB
                        End If
                    End If

                    clsProgress.subCloseProgressWindow()                            'Close Progress Window

                    '----------------------------- Bind Data Grid -----------------------------
                    grdLinked.DataSource = Nothing
                    grdBQUnLinked.DataSource = Nothing
                    grdQuickBooksUnLinked.DataSource = Nothing

                    grdLinked.DataSource = LinkedTables.Expense
                    grdBQUnLinked.DataSource = AOTables.Expense
                    grdQuickBooksUnLinked.DataSource = QBTables.Expense
#End Region

#Region "Time Entries"
                ' Time entries: local time slips are compared with QuickBooks time-tracking
                ' transactions by stored link only. This case has no auto-match pass, so the
                ' AutoMatch flag has no effect here.
                Case DataModule.TimeEntry                           'Time Entries

                    clsProgress.subShowProgressWindow("Matching Time records...")

                    '---------------------------- Clear Table ----------------------------
                    If Not LinkedTables.TimeEntry Is Nothing Then
                        LinkedTables.TimeEntry.Clear()
                    End If

                    If Not AOTables.TimeEntry Is Nothing Then
                        AOTables.TimeEntry.Clear()
                    End If

                    If Not QBTables.TimeEntry Is Nothing Then
                        QBTables.TimeEntry.Clear()
                    End If
                    System.Windows.Forms.Application.DoEvents()
                    '--------------------- Create Request and Data Set -------------------
                    ' Request Time Entries

                    Dim qbTimeList As QBFC5Lib.ITimeTrackingRetList = funGetTimeEntries()

                    ' A Nothing time list skips the query, and the cleared tables are bound empty.
                    If Not qbTimeList Is Nothing Then

                        ' Only slips with slip_type_id = 1 are loaded. Employee, job code and
                        ' project names come from the clc_display and clc_Project_Name columns of
                        ' the same table, so no join is needed.
                        sSQL = "SELECT Time_expense_id As TEID, " & _
                                            "clc_display_user_name AS EmployeeName, " & _
                                            "clc_display_jobcodename As ActivityDescription, " & _
                                            "clc_Project_Name As ProjectName, " & _
                                            "slip_date As TEDate, " & _
                                            "hours As TEHours, " & _
                                            "TimeEntry.QBLinkID " & _
                                    "FROM Time_Expense As TimeEntry " & _
                                    "WHERE slip_type_id = 1"

                        '---------------------------- Query ----------------------------

                        daUserData = New OleDb.OleDbDataAdapter(sSQL, [Global].Connection)        'Create Data Adapter
                        daUserData.Fill(dtData)                         'Fill Data Table from Data Adapter
                        lRowMax = dtData.Rows.Count - 1                 'Get Count of Rows returned

                        If lRowMax < 0 Then
                            MessageBox.Show("There are no Time records" & vbCr & _
                                    "in the " & gs_AppName & " data file.", gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            For lRow = 0 To lRowMax                     'Start loop
                                If clsProgress.funGetCancelStatus() = True Then Exit For
                                clsProgress.subUpdateProgressWindow(lRow + 1, lRowMax + 1)
                                bFound = False
                                ' A blank or null stored link skips the scan and sends the slip to
                                ' the local-only table.
                                If dtData.Rows(lRow).Item("QBLinkID") & "" <> "" Then                     ' If row is already linked do not check unliked rows
                                    sQBLinkID = dtData.Rows(lRow).Item("QBLinkID") & ""                'For speed sake, create some cache variables
                                    For lRowQB = 0 To qbTimeList.Count - 1
                                        If clsProgress.funGetCancelStatus() = True Then Exit For
                                        Dim TimeEntry As ITimeTrackingRet = qbTimeList.GetAt(lRowQB)
                                        ' Transactions are keyed by TxnID rather than ListID.
                                        If sQBLinkID = TimeEntry.TxnID.GetValue Then
                                            drLinked = LinkedTables.TimeEntry.NewRow()
                                            With drLinked
                                                ' TEID is converted to text, so the grid column
                                                ' holds a string form of the key whatever its
                                                ' database type.
                                                .Item("TEID") = System.Convert.ToString(dtData.Rows(lRow).Item("TEID"))
                                                .Item("EmpName") = dtData.Rows(lRow).Item("EmployeeName")
                                                .Item("ActivityDesc") = dtData.Rows(lRow).Item("ActivityDescription")
                                                .Item("ProjectName") = dtData.Rows(lRow).Item("ProjectName")
                                                .Item("TEDate") = dtData.Rows(lRow).Item("TEDate")
                                                .Item("TEHours") = dtData.Rows(lRow).Item("TEHours")
                                                ' Each reference is checked before its FullName,
                                                ' since a time record may lack an employee, item or
                                                ' customer reference.
                                                If TimeEntry.EntityRef IsNot Nothing AndAlso TimeEntry.EntityRef.FullName IsNot Nothing Then .Item("QBEmpName") = TimeEntry.EntityRef.FullName.GetValue
                                                If TimeEntry.ItemServiceRef IsNot Nothing AndAlso TimeEntry.ItemServiceRef.FullName IsNot Nothing Then .Item("QBActivityDesc") = TimeEntry.ItemServiceRef.FullName.GetValue
                                                If TimeEntry.CustomerRef IsNot Nothing AndAlso TimeEntry.CustomerRef.FullName IsNot Nothing Then .Item("QBProjectName") = TimeEntry.CustomerRef.FullName.GetValue
                                                If TimeEntry.TxnDate IsNot Nothing Then .Item("QBDate") = TimeEntry.TxnDate.GetValue
                                                ' Duration is read through GetValue into hours,
                                                ' minutes, seconds and a sign flag.
                                                If TimeEntry.Duration IsNot Nothing Then
                                                    Dim iHours As Short, iMin As Short, iSec As Short, bIsNegative As Boolean
                                                    TimeEntry.Duration.GetValue(iHours, iMin, iSec, bIsNegative)
                                                    ' QBHrs is hours plus minutes as a fraction of an
                                                    ' hour: 2 h 45 min 30 s gives 2 + 45/60 = 2.75,
                                                    ' because the seconds and the sign flag are not part
                                                    ' of the sum.
                                                    .Item("QBHrs") = iHours + (iMin / 60)
                                                End If
                                                .Item("QBLinkID") = TimeEntry.TxnID.GetValue
                                            End With
                                            LinkedTables.TimeEntry.Rows.Add(drLinked)
                                            bFound = True
                                            Exit For
                                        End If
                                    Next lRowQB
                                End If
                                ' With no auto-match for time, any slip not paired through its
                                ' stored ID lands here.
                                If bFound = False Then
                                    drLinked = AOTables.TimeEntry.NewRow()
                                    With drLinked
                                        .Item("TEID") = System.Convert.ToString(dtData.Rows(lRow).Item("TEID"))
                                        .Item("EmpName") = dtData.Rows(lRow).Item("EmployeeName")
                                        .Item("ActivityDesc") = dtData.Rows(lRow).Item("ActivityDescription")
                                        .Item("ProjectName") = dtData.Rows(lRow).Item("ProjectName")
                                        .Item("TEDate") = dtData.Rows(lRow).Item("TEDate")
                                        .Item("TEHours") = dtData.Rows(lRow).Item("TEHours")
                                    End With
                                    AOTables.TimeEntry.Rows.Add(drLinked)
                                End If
                            Next lRow

                            '+++++++++++++++++++++++++ Match Records in QuickBooks and WELLEZA +++++++++++++++++++++++++
                            For lRowQB = 0 To qbTimeList.Count - 1
                                ' A cancel leaves the QuickBooks-only time list incomplete.
                                If clsProgress.funGetCancelStatus() = True Then Exit For
                                Dim TimeEntry As ITimeTrackingRet = qbTimeList.GetAt(lRowQB)
                                ' The lookup is by TxnID, the same value stored in the linked
                                ' rows.
                                Dim aryRow() As DataRow = LinkedTables.TimeEntry.Select("QBLinkID='" & TimeEntry.TxnID.GetValue & "'")
                                If aryRow.Length <= 0 Then
                                    drLinked = QBTables.TimeEntry.NewRow()
                                    With drLinked
                                        If TimeEntry.EntityRef IsNot Nothing AndAlso TimeEntry.EntityRef.FullName IsNot Nothing Then .Item("QBEmpName") = TimeEntry.EntityRef.FullName.GetValue
                                        If TimeEntry.ItemServiceRef IsNot Nothing AndAlso TimeEntry.ItemServiceRef.FullName IsNot Nothing Then .Item("QBActivityDesc") = TimeEntry.ItemServiceRef.FullName.GetValue
                                        If TimeEntry.CustomerRef IsNot Nothing AndAlso TimeEntry.CustomerRef.FullName IsNot Nothing Then .Item("QBProjectName") = TimeEntry.CustomerRef.FullName.GetValue
                                        If TimeEntry.TxnDate IsNot Nothing Then .Item("QBDate") = TimeEntry.TxnDate.GetValue
                                        If TimeEntry.Duration IsNot Nothing Then
                                            Dim iHours As Short, iMin As Short, iSec As Short, bIsNegative As Boolean
                                            TimeEntry.Duration.GetValue(iHours, iMin, iSec, bIsNegative)
                                            ' Same hours formula as the linked row; 0 h 20 min
                                            ' gives about 0.333.
                                            .Item("QBHrs") = iHours + (iMin / 60)
                                        End If
                                        .Item("QBLinkID") = TimeEntry.TxnID.GetValue
                                    End With
                                    QBTables.TimeEntry.Rows.Add(drLinked)
                                End If
                            Next lRowQB

                        End If
                    End If

                    clsProgress.subCloseProgressWindow()                            'Close Progress Window

                    '----------------------------- Bind Data Grid -----------------------------
                    grdLinked.DataSource = Nothing
                    grdBQUnLinked.DataSource = Nothing
                    grdQuickBooksUnLinked.DataSource = Nothing

                    grdLinked.DataSource = LinkedTables.TimeEntry
                    grdBQUnLinked.DataSource = AOTables.TimeEntry
                    grdQuickBooksUnLinked.DataSource = QBTables.TimeEntry
#End Region

#Region "Invoices"

                ' Invoices: local invoices are compared with QuickBooks invoices by stored TxnID,
                ' then by amounts, date and customer link.
                Case DataModule.Invoice                                 'Invoices

                    clsProgress.subShowProgressWindow("Matching Invoices...")

                    '---------------------------- Clear Table ----------------------------
                    If Not LinkedTables.Invoice Is Nothing Then
                        LinkedTables.Invoice.Clear()
                    End If

                    If Not AOTables.Invoice Is Nothing Then
                        AOTables.Invoice.Clear()
                    End If

                    If Not QBTables.Invoice Is Nothing Then
                        QBTables.Invoice.Clear()
                    End If
                    System.Windows.Forms.Application.DoEvents()
                    '--------------------- Create Request and Data Set -------------------
                    ' Request Invoices
                    Dim qbInvoiceList As QBFC5Lib.IInvoiceRetList = funGetInvoices()

                    ' A Nothing invoice list skips the query, and the cleared tables are bound
                    ' empty.
                    If Not qbInvoiceList Is Nothing Then
                        ' Invoice, Project and contact are joined in the WHERE clause, so an
                        ' invoice whose project or client row is missing is not loaded. The
                        ' project's and the client's own QuickBooks links come along for the
                        ' customer test in auto-match.
                        sSQL = "SELECT invoice_id As TransactionID, " & _
                                            "invoice_number As TransactionInvNum, " & _
                                            "time_amount As ServiceAmt, " & _
                                            "invoice_amount As TransactionInvBillAmt, " & _
                                            "TransactionTable.create_date As TransactionDate, " & _
                                            "TransactionTable.invoice_date As InvoiceDate, " & _
                                            "TransactionTable.project_id As ProjectID, " & _
                                            "TransactionTable.QBLinkID,Project.QBLinkID As ProjectQBLinkID,Client.QBLinkID As ClientQBLinkID " & _
                                            "FROM invoice As TransactionTable, Project, contact As Client " & _
                                            "WHERE TransactionTable.Project_ID=Project.Project_ID And Project.contact_ID=Client.contact_ID;"

                        '---------------------------- Query ----------------------------

                        daUserData = New OleDb.OleDbDataAdapter(sSQL, [Global].Connection)        'Create Data Adapter
                        daUserData.Fill(dtData)                                     'Fill Data Table from Data Adapter
                        lRowMax = dtData.Rows.Count - 1                             'Get Count of Rows returned
                        If lRowMax < 0 Then
                            MessageBox.Show("There are no Invoices" & vbCr & _
                                    "in the " & gs_AppName & " data file.", gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            For lRow = 0 To lRowMax                     'Start loop
                                If clsProgress.funGetCancelStatus() = True Then Exit For
                                clsProgress.subUpdateProgressWindow(lRow + 1, lRowMax + 1)
                                bFound = False
                                ' A blank or null stored link skips the TxnID scan.
                                If dtData.Rows(lRow).Item("QBLinkID") & "" <> "" Then                     ' If row is already linked do not check unliked rows
                                    sQBLinkID = dtData.Rows(lRow).Item("QBLinkID") & ""                'For speed sake, create some cache variables
                                    For lRowQB = 0 To qbInvoiceList.Count - 1
                                        If clsProgress.funGetCancelStatus() = True Then Exit For
                                        Dim Invoice As IInvoiceRet = qbInvoiceList.GetAt(lRowQB)
                                        ' Invoices are transactions, so the stored link is
                                        ' compared with TxnID.
                                        If sQBLinkID = Invoice.TxnID.GetValue Then
                                            drLinked = LinkedTables.Invoice.NewRow()
                                            With drLinked
                                                ' TransactionID is kept as text; the auto-match
                                                ' UPDATE wraps the same text in braces.
                                                .Item("TransactionID") = System.Convert.ToString(dtData.Rows(lRow).Item("TransactionID"))
                                                .Item("InvoiceNum") = dtData.Rows(lRow).Item("TransactionInvNum")
                                                .Item("ServiceAmt") = dtData.Rows(lRow).Item("ServiceAmt")
                                                .Item("InvoiceAmt") = dtData.Rows(lRow).Item("TransactionInvBillAmt")
                                                .Item("Date") = dtData.Rows(lRow).Item("InvoiceDate")
                                                .Item("ProjectID") = dtData.Rows(lRow).Item("ProjectID")
                                                If Invoice.Subtotal IsNot Nothing Then .Item("QBSubTotal") = Invoice.Subtotal.GetValue
                                                If Invoice.RefNumber IsNot Nothing Then .Item("QBInvoiceNum") = Invoice.RefNumber.GetValue
                                                ' QBInvoiceAmt is computed by funGetInvoiceAmount
                                                ' from the whole invoice, and the same helper feeds
                                                ' the auto-match test, so the shown and compared
                                                ' amounts come from one place.
                                                .Item("QBInvoiceAmt") = funGetInvoiceAmount(Invoice)
                                                If Invoice.TxnDate IsNot Nothing Then .Item("QBDate") = Invoice.TxnDate.GetValue
                                                ' The customer reference's FullName, a customer or a
                                                ' customer:job path, is shown as the project name.
                                                If Invoice.CustomerRef IsNot Nothing AndAlso Invoice.CustomerRef.FullName IsNot Nothing Then .Item("QBProjectName") = Invoice.CustomerRef.FullName.GetValue
                                                .Item("QBLinkID") = Invoice.TxnID.GetValue
                                            End With
                                            LinkedTables.Invoice.Rows.Add(drLinked)
                                            bFound = True
                                            Exit For
                                        End If
                                    Next lRowQB
                                End If
                                ' Unpaired invoices are auto-matched only when the main form's
                                ' AutoMatch flag is on.
                                If frmMainQBLink.DefInstance.AutoMatch = True Then
                                    If bFound = False Then
                                        For lRowQB = 0 To qbInvoiceList.Count - 1
                                            If clsProgress.funGetCancelStatus() = True Then Exit For
                                            Dim Invoice As IInvoiceRet = qbInvoiceList.GetAt(lRowQB)
                                            ' Declared inside the loop, where VB would keep their
                                            ' values across iterations; both are assigned on every
                                            ' pass, so no old value is used.
                                            Dim dbSubtotal As Double, dtmDate As DateTime
                                            ' A missing subtotal counts as 0 and a missing date as
                                            ' Now, mirroring the defaults used for null local
                                            ' values in the test below.
                                            If Invoice.Subtotal Is Nothing Then dbSubtotal = 0.0 Else dbSubtotal = Invoice.Subtotal.GetValue
                                            If Invoice.TxnDate Is Nothing Then dtmDate = Now Else dtmDate = Invoice.TxnDate.GetValue
                                            ' All five conditions must hold. Local time_amount
                                            ' equals the QuickBooks subtotal. Local invoice_amount
                                            ' equals funGetInvoiceAmount. The dates are equal. The
                                            ' invoice's customer ListID equals the project's or
                                            ' the client's stored link. The TxnID is not already
                                            ' linked. Null local amounts count as 0. An invoice
                                            ' with 1,200.00 in services and 1,296.00 billed, on
                                            ' the same date, for a job linked to the project,
                                            ' matches.
                                            If Convert.ToDouble(IIf(IsDBNull(dtData.Rows(lRow).Item("ServiceAmt")), 0, dtData.Rows(lRow).Item("ServiceAmt"))) = dbSubtotal AndAlso _
                                                    Convert.ToDouble(IIf(IsDBNull(dtData.Rows(lRow).Item("TransactionInvBillAmt")), 0, dtData.Rows(lRow).Item("TransactionInvBillAmt"))) = funGetInvoiceAmount(Invoice) AndAlso _
                                                    Convert.ToDateTime(IIf(IsDBNull(dtData.Rows(lRow).Item("InvoiceDate")), Now, dtData.Rows(lRow).Item("InvoiceDate"))) = dtmDate AndAlso Not Invoice.CustomerRef Is Nothing AndAlso _
                                                    (Invoice.CustomerRef.ListID.GetValue = dtData.Rows(lRow).Item("ProjectQBLinkID") & "" Or _
                                                    Invoice.CustomerRef.ListID.GetValue = dtData.Rows(lRow).Item("ClientQBLinkID") & "") AndAlso _
                                                    funIsAlredyLinked("Invoice", Invoice.TxnID.GetValue) = False Then
                                                ' The ID goes inside braces in the WHERE literal,
                                                ' the same braced form the payment case writes.
                                                sSQL = "UPDATE TransactionTable SET QBLinkID = '" & _
                                                    Invoice.TxnID.GetValue.Replace("'", "''") & "' WHERE TransactionID = '{" & _
                                                    System.Convert.ToString(dtData.Rows(lRow).Item("TransactionID")).Replace("'", "''") & "}'"
                                                ' Written immediately, with no transaction opened in
                                                ' this method.
                                                clsProcs.funExecuteQuery(sSQL)
                                                drLinked = LinkedTables.Invoice.NewRow()
                                                With drLinked
                                                    .Item("TransactionID") = System.Convert.ToString(dtData.Rows(lRow).Item("TransactionID"))
                                                    .Item("InvoiceNum") = dtData.Rows(lRow).Item("TransactionInvNum")
                                                    .Item("ServiceAmt") = dtData.Rows(lRow).Item("ServiceAmt")
                                                    .Item("InvoiceAmt") = dtData.Rows(lRow).Item("TransactionInvBillAmt")
                                                    .Item("Date") = dtData.Rows(lRow).Item("InvoiceDate")
                                                    .Item("ProjectID") = dtData.Rows(lRow).Item("ProjectID")
                                                    If Invoice.Subtotal IsNot Nothing Then .Item("QBSubTotal") = Invoice.Subtotal.GetValue
                                                    If Invoice.RefNumber IsNot Nothing Then .Item("QBInvoiceNum") = Invoice.RefNumber.GetValue
                                                    .Item("QBInvoiceAmt") = funGetInvoiceAmount(Invoice)
                                                    If Invoice.TxnDate IsNot Nothing Then .Item("QBDate") = Invoice.TxnDate.GetValue
                                                    If Invoice.CustomerRef IsNot Nothing AndAlso Invoice.CustomerRef.FullName IsNot Nothing Then .Item("QBProjectName") = Invoice.CustomerRef.FullName.GetValue
                                                    .Item("QBLinkID") = Invoice.TxnID.GetValue
                                                End With
                                                LinkedTables.Invoice.Rows.Add(drLinked)
                                                bFound = True
                                                Exit For
                                            End If
                                        Next lRowQB
                                    End If
                                End If
                                ' Invoices with no partner go to the local-only table.
                                If bFound = False Then
                                    drLinked = AOTables.Invoice.NewRow()
                                    With drLinked
                                        .Item("TransactionID") = System.Convert.ToString(dtData.Rows(lRow).Item("TransactionID"))
                                        .Item("InvoiceNum") = dtData.Rows(lRow).Item("TransactionInvNum")
                                        .Item("ServiceAmt") = dtData.Rows(lRow).Item("ServiceAmt")
                                        .Item("InvoiceAmt") = dtData.Rows(lRow).Item("TransactionInvBillAmt")
                                        .Item("Date") = dtData.Rows(lRow).Item("InvoiceDate")
                                        .Item("ProjectID") = dtData.Rows(lRow).Item("ProjectID")
                                    End With
                                    AOTables.Invoice.Rows.Add(drLinked)
                                End If
                            Next lRow

                            '+++++++++++++++++++++++++ Match Records in QuickBooks and WELLEZA +++++++++++++++++++++++++
                            For lRowQB = 0 To qbInvoiceList.Count - 1
                                If clsProgress.funGetCancelStatus() = True Then Exit For
                                Dim Invoice As IInvoiceRet = qbInvoiceList.GetAt(lRowQB)
                                ' A QuickBooks invoice is QuickBooks-only when no linked row
                                ' carries its TxnID.
                                Dim aryRow() As DataRow = LinkedTables.Invoice.Select("QBLinkID='" & Invoice.TxnID.GetValue & "'")
                                If aryRow.Length <= 0 Then
                                    drLinked = QBTables.Invoice.NewRow()
                                    With drLinked
                                        If Invoice.Subtotal IsNot Nothing Then .Item("QBSubTotal") = Invoice.Subtotal.GetValue
                                        If Invoice.RefNumber IsNot Nothing Then .Item("QBInvoiceNum") = Invoice.RefNumber.GetValue
                                        .Item("QBInvoiceAmt") = funGetInvoiceAmount(Invoice)
                                        If Invoice.TxnDate IsNot Nothing Then .Item("QBDate") = Invoice.TxnDate.GetValue
                                        If Invoice.CustomerRef IsNot Nothing AndAlso Invoice.CustomerRef.FullName IsNot Nothing Then .Item("QBProjectName") = Invoice.CustomerRef.FullName.GetValue
                                        .Item("QBLinkID") = Invoice.TxnID.GetValue
                                    End With
                                    QBTables.Invoice.Rows.Add(drLinked)
                                End If
                            Next lRowQB
                        End If
                    End If

                    clsProgress.subCloseProgressWindow()                            'Close Progress Window

                    '----------------------------- Bind Data Grid -----------------------------
                    grdLinked.DataSource = Nothing
                    grdBQUnLinked.DataSource = Nothing
                    grdQuickBooksUnLinked.DataSource = Nothing

                    grdLinked.DataSource = LinkedTables.Invoice
                    grdBQUnLinked.DataSource = AOTables.Invoice
                    grdQuickBooksUnLinked.DataSource = QBTables.Invoice
#End Region

#Region "Payments"

                ' Payments: local transactions are compared with QuickBooks received payments by
                ' stored TxnID, then by date, amount and client link.
                Case DataModule.Payment                             'Payments
                    clsProgress.subShowProgressWindow("Matching Payments...")

                    '---------------------------- Clear Table ----------------------------
                    If Not LinkedTables.Payment Is Nothing Then
                        LinkedTables.Payment.Clear()
                    End If

                    If Not AOTables.Payment Is Nothing Then
                        AOTables.Payment.Clear()
                    End If

                    If Not QBTables.Payment Is Nothing Then
                        QBTables.Payment.Clear()
                    End If
                    System.Windows.Forms.Application.DoEvents()
                    '--------------------- Create Request and Data Set -------------------
                    ' Request Payments
                    Dim qbPaymentList As QBFC5Lib.IReceivePaymentRetList = funGetPayments()

                    ' A Nothing payment list skips the query, and the cleared tables are bound
                    ' empty.
                    If Not qbPaymentList Is Nothing Then
                        ' payAmt takes the first non-null of clc_payment, clc_credit and
                        ' clc_retainer, else 0; payment null, credit 50 and retainer 200 give 50.
                        ' Every transaction_table row with a matching contact is loaded, with no
                        ' type filter.
                        sSQL = " SELECT trans_id As PayID," & _
                                "transaction_date As PayDate," & _
                                "ISNULL(clc_payment,isnull(clc_credit,ISNULL(clc_retainer,0))) as payAmt," & _
                                " Payment.contact_id As ClientID," & _
                                " company_name As ClientCompany," & _
                                " Client.qblinkid AS ClientQBLinkID,Client.first_name as ClientFName,Client.middle_initial as ClientMI,Client.last_name as ClientLName," & _
                                " Payment.QBLinkID " & _
                                " FROM [transaction_table] Payment, contact Client" & _
                                " WHERE  (Client.contact_id = Payment.contact_ID) "
                        '---------------------------- Query ----------------------------

                        daUserData = New OleDb.OleDbDataAdapter(sSQL, [Global].Connection)        'Create Data Adapter
                        daUserData.Fill(dtData)                                     'Fill Data Table from Data Adapter
                        lRowMax = dtData.Rows.Count - 1                             'Get Count of Rows returned
                        If lRowMax < 0 Then
                            MessageBox.Show("There are no Payments" & vbCr & _
                                    "in the " & gs_AppName & " data file.", gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            For lRow = 0 To lRowMax                     'Start loop
                                If clsProgress.funGetCancelStatus() = True Then Exit For
                                clsProgress.subUpdateProgressWindow(lRow + 1, lRowMax + 1)
                                bFound = False
                                ' A blank or null stored link skips the TxnID scan.
                                If dtData.Rows(lRow).Item("QBLinkID") & "" <> "" Then                     ' If row is already linked do not check unliked rows
                                    sQBLinkID = dtData.Rows(lRow).Item("QBLinkID") & ""                'For speed sake, create some cache variables
                                    For lRowQB = 0 To qbPaymentList.Count - 1
                                        If clsProgress.funGetCancelStatus() = True Then Exit For
                                        Dim Payment As IReceivePaymentRet = qbPaymentList.GetAt(lRowQB)
                                        ' Received payments are transactions, so the comparison is
                                        ' on TxnID.
                                        If sQBLinkID = Payment.TxnID.GetValue Then
                                            drLinked = LinkedTables.Payment.NewRow()
                                            With drLinked
                                                .Item("PayID") = System.Convert.ToString(dtData.Rows(lRow).Item("PayID"))
                                                .Item("Date") = dtData.Rows(lRow).Item("PayDate")
                                                ' The query alias is payAmt; the PayAmt lookup finds
                                                ' it because DataTable column names match
                                                ' case-insensitively.
                                                .Item("Amount") = dtData.Rows(lRow).Item("PayAmt")
                                                .Item("ClientID") = dtData.Rows(lRow).Item("ClientID")
                                                .Item("ClientFirstName") = dtData.Rows(lRow).Item("ClientFName")
                                                .Item("ClientMiddleName") = dtData.Rows(lRow).Item("ClientMI")
                                                .Item("ClientLastName") = dtData.Rows(lRow).Item("ClientLName")
                                                .Item("ClientCompany") = dtData.Rows(lRow).Item("ClientCompany")
                                                If Payment.TxnDate IsNot Nothing Then .Item("QBDate") = Payment.TxnDate.GetValue
                                                If Payment.TotalAmount IsNot Nothing Then .Item("QBAmount") = Payment.TotalAmount.GetValue
                                                If Payment.CustomerRef IsNot Nothing AndAlso Payment.CustomerRef.FullName IsNot Nothing Then
                                                    ' Only the part before the first colon is kept, the
                                                    ' top-level customer of a customer:job path. 'Doe,
                                                    ' Jane:Kitchen' gives 'Doe, Jane', and a name
                                                    ' without a colon is used whole.
                                                    If Payment.CustomerRef.FullName.GetValue.IndexOf(":") > -1 Then
                                                        .Item("QBClientName") = Payment.CustomerRef.FullName.GetValue.Substring(0, Payment.CustomerRef.FullName.GetValue.IndexOf(":"))
                                                    Else
                                                        .Item("QBClientName") = Payment.CustomerRef.FullName.GetValue
                                                    End If
                                                End If
                                                .Item("QBLinkID") = Payment.TxnID.GetValue
                                            End With
                                            LinkedTables.Payment.Rows.Add(drLinked)
                                            bFound = True
                                            Exit For
                                        End If
                                    Next lRowQB
                                End If
                                If frmMainQBLink.DefInstance.AutoMatch = True Then
                                    If bFound = False Then
                                        For lRowQB = 0 To qbPaymentList.Count - 1
                                            If clsProgress.funGetCancelStatus() = True Then Exit For
                                            Dim Payment As IReceivePaymentRet = qbPaymentList.GetAt(lRowQB)
                                            ' Declared in the loop but assigned on every pass, so
                                            ' no value carries over between QuickBooks payments.
                                            Dim dbAmount As Double, dtmDate As DateTime, sCust As String
                                            ' A missing date becomes Now and a missing amount 0,
                                            ' the same defaults applied to null local values in
                                            ' the test below.
                                            If Payment.TxnDate Is Nothing Then dtmDate = Now Else dtmDate = Payment.TxnDate.GetValue
                                            If Payment.TotalAmount Is Nothing Then dbAmount = 0.0 Else dbAmount = Payment.TotalAmount.GetValue
                                            ' The customer's ListID, or an empty string when the
                                            ' payment has no customer reference.
                                            If Payment.CustomerRef Is Nothing Then sCust = "" Else sCust = Payment.CustomerRef.ListID.GetValue
                                            ' Date, amount and client link must all match, and the
                                            ' payment must not already be linked. The customer
                                            ' test compares only against the client's stored link,
                                            ' not a project link as the invoice test does. A null
                                            ' local ClientQBLinkID becomes an empty string and so
                                            ' equals a payment with no customer.
                                            If Convert.ToDateTime(IIf(IsDBNull(dtData.Rows(lRow).Item("PayDate")), Now, dtData.Rows(lRow).Item("PayDate"))) = dtmDate AndAlso _
                                                    Convert.ToDouble(IIf(IsDBNull(dtData.Rows(lRow).Item("PayAmt")), 0, dtData.Rows(lRow).Item("PayAmt"))) = dbAmount AndAlso _
                                                    IIf(IsDBNull(dtData.Rows(lRow).Item("ClientQBLinkID")), "", dtData.Rows(lRow).Item("ClientQBLinkID")) = sCust AndAlso _
                                                    funIsAlredyLinked("Payment", Payment.TxnID.GetValue) = False Then
                                                ' Keyed by PayID wrapped in braces, the same form as
                                                ' the invoice update.
                                                sSQL = "UPDATE TransactionTable SET QBLinkID = '" & _
                                                    Payment.TxnID.GetValue.Replace("'", "''") & "' WHERE TransactionID = '{" & _
                                                    System.Convert.ToString(dtData.Rows(lRow).Item("PayID")).Replace("'", "''") & "}'"
                                                ' Written immediately, so the link remains even if
                                                ' the run is later cancelled.
                                                clsProcs.funExecuteQuery(sSQL)

                                                drLinked = LinkedTables.Payment.NewRow()
                                                With drLinked
                                                    .Item("PayID") = System.Convert.ToString(dtData.Rows(lRow).Item("PayID"))
                                                    .Item("Date") = dtData.Rows(lRow).Item("PayDate")
                                                    .Item("Amount") = dtData.Rows(lRow).Item("PayAmt")
                                                    .Item("ClientID") = dtData.Rows(lRow).Item("ClientID")
                                                    .Item("ClientFirstName") = dtData.Rows(lRow).Item("ClientFName")
                                                    .Item("ClientMiddleName") = dtData.Rows(lRow).Item("ClientMI")
                                                    .Item("ClientLastName") = dtData.Rows(lRow).Item("ClientLName")
                                                    .Item("ClientCompany") = dtData.Rows(lRow).Item("ClientCompany")
                                                    If Payment.TxnDate IsNot Nothing Then .Item("QBDate") = Payment.TxnDate.GetValue
                                                    If Payment.TotalAmount IsNot Nothing Then .Item("QBAmount") = Payment.TotalAmount.GetValue
                                                    If Payment.CustomerRef IsNot Nothing AndAlso Payment.CustomerRef.FullName IsNot Nothing Then
                                                        If Payment.CustomerRef.FullName.GetValue.IndexOf(":") > -1 Then
                                                            .Item("QBClientName") = Payment.CustomerRef.FullName.GetValue.Substring(0, Payment.CustomerRef.FullName.GetValue.IndexOf(":"))
                                                        Else
                                                            .Item("QBClientName") = Payment.CustomerRef.FullName.GetValue
                                                        End If
                                                    End If
                                                    .Item("QBLinkID") = Payment.TxnID.GetValue
                                                End With
                                                LinkedTables.Payment.Rows.Add(drLinked)
                                                bFound = True
                                                Exit For
                                            End If
                                        Next lRowQB
                                    End If
                                End If
                                ' Payments with no partner go to the local-only table with their
                                ' client details.
                                If bFound = False Then
                                    drLinked = AOTables.Payment.NewRow()
                                    With drLinked
                                        .Item("PayID") = System.Convert.ToString(dtData.Rows(lRow).Item("PayID"))
                                        .Item("Date") = dtData.Rows(lRow).Item("PayDate")
                                        .Item("Amount") = dtData.Rows(lRow).Item("PayAmt")
                                        .Item("ClientID") = dtData.Rows(lRow).Item("ClientID")
                                        .Item("ClientFirstName") = dtData.Rows(lRow).Item("ClientFName")
                                        .Item("ClientMiddleName") = dtData.Rows(lRow).Item("ClientMI")
                                        .Item("ClientLastName") = dtData.Rows(lRow).Item("ClientLName")
                                        .Item("ClientCompany") = dtData.Rows(lRow).Item("ClientCompany")
                                    End With
                                    AOTables.Payment.Rows.Add(drLinked)
                                End If
                            Next lRow

                            '+++++++++++++++++++++++++ Match Records in QuickBooks and WELLEZA +++++++++++++++++++++++++
                            For lRowQB = 0 To qbPaymentList.Count - 1
                                If clsProgress.funGetCancelStatus() = True Then Exit For
                                Dim Payment As IReceivePaymentRet = qbPaymentList.GetAt(lRowQB)
                                ' A QuickBooks payment is QuickBooks-only when no linked row
                                ' carries its TxnID.
                                Dim aryRow() As DataRow = LinkedTables.Payment.Select("QBLinkID='" & Payment.TxnID.GetValue & "'")
                                If aryRow.Length <= 0 Then
                                    drLinked = QBTables.Payment.NewRow()
                                    With drLinked
                                        If Payment.TxnDate IsNot Nothing Then .Item("QBDate") = Payment.TxnDate.GetValue
                                        If Payment.TotalAmount IsNot Nothing Then .Item("QBAmount") = Payment.TotalAmount.GetValue
                                        If Payment.CustomerRef IsNot Nothing AndAlso Payment.CustomerRef.FullName IsNot Nothing Then
                                            If Payment.CustomerRef.FullName.GetValue.IndexOf(":") > -1 Then
                                                .Item("QBClientName") = Payment.CustomerRef.FullName.GetValue.Substring(0, Payment.CustomerRef.FullName.GetValue.IndexOf(":"))
                                            Else
                                                .Item("QBClientName") = Payment.CustomerRef.FullName.GetValue
                                            End If
                                        End If
                                        .Item("QBLinkID") = Payment.TxnID.GetValue
                                    End With
                                    QBTables.Payment.Rows.Add(drLinked)
                                End If
                            Next lRowQB
                        End If
                    End If

                    clsProgress.subCloseProgressWindow()                            'Close Progress Window

                    '----------------------------- Bind Data Grid -----------------------------
                    grdLinked.DataSource = Nothing
                    grdBQUnLinked.DataSource = Nothing
                    grdQuickBooksUnLinked.DataSource = Nothing

                    grdLinked.DataSource = LinkedTables.Payment
                    grdBQUnLinked.DataSource = AOTables.Payment
                    grdQuickBooksUnLinked.DataSource = QBTables.Payment
#End Region

            End Select

        Catch ex As Exception                                           'If errors, display message
            ' The only place that marks failure; the caller sees False for any exception thrown in
            ' the chosen case.
            bCompleted = False                                          'Set the flag
            ' The exception is handed on here rather than rethrown, so the caller learns of it
            ' only through the False result.
            clsProcs.subExceptionHandler(ex, True)                               'Pass exeption to handler

        Finally                                                         'Regardless of success or failure
            ' dtData is created at its declaration, so it can be disposed without a Nothing check.
            ' The shared tables the grids now show are separate objects and are not touched.
            dtData.Dispose()                                            'Do Memory cleanup for data table
            ' daUserData stays Nothing when the case never reached the query, for instance when
            ' QuickBooks returned no list.
            If Not daUserData Is Nothing Then                                'If Data Adapter object is valid
                daUserData.Dispose()                                    'Do Memory cleanup for data adapter
            End If
        End Try

        ' True after a normal run, a cancel or an empty data set; False only after the Catch ran.
        Return bCompleted                                               'Return value

    End Function

#End Region


End Class
