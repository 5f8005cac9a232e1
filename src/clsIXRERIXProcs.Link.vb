' Pairs one application record with one QuickBooks record, and checks whether a QuickBooks link ID
' is already in use. funLink reads the single selected row of each unlinked grid. It writes the
' QuickBooks row's QBLinkID into one or more database tables chosen by the data module, copies
' both rows' display text into a new row of the linked grid, and then deletes both selected rows.
' funIsAlredyLinked counts rows carrying a given link ID in a table picked by a name string, and
' reports any error as already linked. The two functions share no state and neither calls the
' other.
Imports Infragistics.Win.UltraWinGrid

Partial Public Class clsIXRERIXProcs

#Region "Functions"

#Region "Utilities"

    ''' <summary>
    ''' Manually links Selected rows in the BQ and QB Grids
    ''' </summary>
    Friend Shared Function funLink(ByVal dmSelected As mdlDecl.DataModule, ByRef grdLinked As Infragistics.Win.UltraWinGrid.UltraGrid, ByRef grdBQUnLinked As Infragistics.Win.UltraWinGrid.UltraGrid, ByRef grdQuickBooksUnLinked As Infragistics.Win.UltraWinGrid.UltraGrid) As Boolean
        ' Starts as False, so every early Exit Function below returns False without touching the
        ' database or the grids.
        Dim bResult As Boolean

        ' Exactly one row must be selected in each unlinked grid; zero or several rows in either
        ' grid stop the link with a message. Every branch below reads Selected.Rows(0) of both
        ' grids, which depends on this check.
        If grdBQUnLinked.Selected.Rows.Count <> 1 Then
            ' The application grid is checked first, so when both selections are wrong only this
            ' message appears.
            MessageBox.Show("Please select the " & gs_AppName & " record that you would like to link.", gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Information) : Exit Function
        ElseIf grdQuickBooksUnLinked.Selected.Rows.Count <> 1 Then
            MessageBox.Show("Please select the QuickBooks record that you would like to link.", gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Information) : Exit Function
        End If

        ' Set to True only after both selections pass, so only the Catch block below can turn it
        ' back to False.
        bResult = True

        Dim aSQLstring As String
        Dim LinkedRow As UltraGridRow

        Try

            ' Each case builds and runs its UPDATE statements first, then adds the matching row to
            ' the linked grid. If dmSelected matches no case, no update runs and no row is added,
            ' but the two selected rows are still deleted after the Select.
            Select Case dmSelected
                Case mdlDecl.DataModule.Activity
                    ' The link ID comes from the QuickBooks grid's QBLinkID cell and the key from
                    ' the application grid, both trimmed and with single quotes doubled. For
                    ' example, the ID AB'1 becomes 'AB''1' inside the SQL literal.
                    aSQLstring = "UPDATE pref_job_codes SET QBLinkID = '" & grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim.Replace("'", "''") _
                            & "' WHERE pref_job_code_id = '" & grdBQUnLinked.Selected.Rows(0).Cells("ActivityID").Text.Trim.Replace("'", "''") & "'"
                    clsProcs.funExecuteQuery(aSQLstring)
                    ' The same link ID is written a second time, to project_job_code, matching its
                    ' own id column against the same ActivityID value.
                    aSQLstring = "UPDATE project_job_code SET QBLinkID = '" & grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim.Replace("'", "''") _
                            & "' WHERE project_job_code_id = '" & grdBQUnLinked.Selected.Rows(0).Cells("ActivityID").Text.Trim.Replace("'", "''") & "'"
                    clsProcs.funExecuteQuery(aSQLstring)
                    ' AddNew on band 0 creates the linked-grid row, which is then filled from both
                    ' selections. Values are taken from each cell's Text, so they are the trimmed
                    ' display strings, not the underlying typed values.
                    LinkedRow = grdLinked.DisplayLayout.Bands(0).AddNew
                    With LinkedRow
                        .Cells("ActivityID").Value = grdBQUnLinked.Selected.Rows(0).Cells("ActivityID").Text.Trim
                        .Cells("Description").Value = grdBQUnLinked.Selected.Rows(0).Cells("Description").Text.Trim
                        .Cells("QBName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBName").Text.Trim
                        .Cells("QBLinkID").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim
                    End With

                Case mdlDecl.DataModule.Client
                    ' Clients are stored in the contact table and matched on contact_id using the
                    ' ClientID cell.
                    aSQLstring = "UPDATE contact SET QBLinkID = '" & grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim.Replace("'", "''") _
                            & "' WHERE contact_id = '" & grdBQUnLinked.Selected.Rows(0).Cells("ClientID").Text.Trim.Replace("'", "''") & "'"
                    clsProcs.funExecuteQuery(aSQLstring)
                    LinkedRow = grdLinked.DisplayLayout.Bands(0).AddNew
                    With LinkedRow
                        .Cells("ClientID").Value = grdBQUnLinked.Selected.Rows(0).Cells("ClientID").Text.Trim
                        .Cells("FirstName").Value = grdBQUnLinked.Selected.Rows(0).Cells("FirstName").Text.Trim
                        .Cells("MiddleName").Value = grdBQUnLinked.Selected.Rows(0).Cells("MiddleName").Text.Trim
                        .Cells("LastName").Value = grdBQUnLinked.Selected.Rows(0).Cells("LastName").Text.Trim
                        .Cells("Company").Value = grdBQUnLinked.Selected.Rows(0).Cells("Company").Text.Trim
                        .Cells("QBName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBName").Text.Trim
                        .Cells("QBFirstName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBFirstName").Text.Trim
                        .Cells("QBMiddleName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBMiddleName").Text.Trim
                        .Cells("QBLastName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLastName").Text.Trim
                        .Cells("QBCompany").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBCompany").Text.Trim
                        .Cells("QBLinkID").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim
                    End With

                Case mdlDecl.DataModule.Employee
                    ' Employees get the link ID in three tables, each through a separate
                    ' funExecuteQuery call keyed on the same user_id. If a later call throws, the
                    ' earlier updates have already been issued, and the Catch block does not undo
                    ' them.
                    aSQLstring = "UPDATE [USER_Table] SET QBLinkID = '" & grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim.Replace("'", "''") _
                            & "' WHERE user_id = '" & grdBQUnLinked.Selected.Rows(0).Cells("EmployeeID").Text.Trim.Replace("'", "''") & "'"
                    clsProcs.funExecuteQuery(aSQLstring)

                    aSQLstring = "UPDATE [USER_HR] SET QBLinkID = '" & grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim.Replace("'", "''") _
                            & "' WHERE user_id = '" & grdBQUnLinked.Selected.Rows(0).Cells("EmployeeID").Text.Trim.Replace("'", "''") & "'"
                    clsProcs.funExecuteQuery(aSQLstring)

                    aSQLstring = "UPDATE [user_contact] SET QBLinkID = '" & grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim.Replace("'", "''") _
                            & "' WHERE user_id = '" & grdBQUnLinked.Selected.Rows(0).Cells("EmployeeID").Text.Trim.Replace("'", "''") & "'"
                    clsProcs.funExecuteQuery(aSQLstring)

                    ' The linked-grid row for an employee has no QBName cell, unlike the client
                    ' and vendor rows; only the split QuickBooks name parts are copied.
                    LinkedRow = grdLinked.DisplayLayout.Bands(0).AddNew
                    With LinkedRow
                        .Cells("EmployeeID").Value = grdBQUnLinked.Selected.Rows(0).Cells("EmployeeID").Text.Trim
                        .Cells("FirstName").Value = grdBQUnLinked.Selected.Rows(0).Cells("FirstName").Text.Trim
                        .Cells("MiddleName").Value = grdBQUnLinked.Selected.Rows(0).Cells("MiddleName").Text.Trim
                        .Cells("LastName").Value = grdBQUnLinked.Selected.Rows(0).Cells("LastName").Text.Trim
                        .Cells("QBFirstName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBFirstName").Text.Trim
                        .Cells("QBMiddleName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBMiddleName").Text.Trim
                        .Cells("QBLastName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLastName").Text.Trim
                        .Cells("QBLinkID").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim
                    End With

                Case mdlDecl.DataModule.Expense
                    ' Expenses are keyed by the Account_Code_ID cell rather than ExpenseID,
                    ' although both are copied to the linked grid.
                    aSQLstring = "UPDATE account_code SET QBLinkID = '" & grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim.Replace("'", "''") _
                            & "' WHERE account_code_id = '" & grdBQUnLinked.Selected.Rows(0).Cells("Account_Code_ID").Text.Trim.Replace("'", "''") & "'"
                    clsProcs.funExecuteQuery(aSQLstring)
                    LinkedRow = grdLinked.DisplayLayout.Bands(0).AddNew
                    With LinkedRow
                        .Cells("Account_Code_ID").Value = grdBQUnLinked.Selected.Rows(0).Cells("Account_Code_ID").Text.Trim
                        .Cells("ExpenseID").Value = grdBQUnLinked.Selected.Rows(0).Cells("ExpenseID").Text.Trim
                        .Cells("Description").Value = grdBQUnLinked.Selected.Rows(0).Cells("Description").Text.Trim
                        .Cells("QBName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBName").Text.Trim
                        .Cells("QBLinkID").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim
                    End With

                Case mdlDecl.DataModule.Invoice
                    ' Invoices are keyed by the TransactionID cell, matched against invoice_id.
                    aSQLstring = "UPDATE invoice SET QBLinkID = '" & grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim.Replace("'", "''") _
                            & "' WHERE invoice_id = '" & grdBQUnLinked.Selected.Rows(0).Cells("TransactionID").Text.Trim.Replace("'", "''") & "'"
                    clsProcs.funExecuteQuery(aSQLstring)
                    LinkedRow = grdLinked.DisplayLayout.Bands(0).AddNew
                    With LinkedRow
                        .Cells("TransactionID").Value = grdBQUnLinked.Selected.Rows(0).Cells("TransactionID").Text.Trim
                        .Cells("Date").Value = grdBQUnLinked.Selected.Rows(0).Cells("Date").Text.Trim
                        .Cells("InvoiceNum").Value = grdBQUnLinked.Selected.Rows(0).Cells("InvoiceNum").Text.Trim
                        ' A blank amount leaves the cell unset. Otherwise the text is parsed as a
                        ' Decimal with the Currency style, which accepts the current culture's
                        ' symbol, group separators and parentheses; under en-US, "$1,234.50"
                        ' becomes 1234.50 and "(12.00)" becomes -12. Unparsable text throws after
                        ' the UPDATE has run and the row has been added, and the function returns
                        ' False.
                        If grdBQUnLinked.Selected.Rows(0).Cells("ServiceAmt").Text.Trim <> "" Then .Cells("ServiceAmt").Value = Decimal.Parse(grdBQUnLinked.Selected.Rows(0).Cells("ServiceAmt").Text.Trim, Globalization.NumberStyles.Currency)
                        If grdBQUnLinked.Selected.Rows(0).Cells("InvoiceAmt").Text.Trim <> "" Then .Cells("InvoiceAmt").Value = Decimal.Parse(grdBQUnLinked.Selected.Rows(0).Cells("InvoiceAmt").Text.Trim, Globalization.NumberStyles.Currency)
                        .Cells("ProjectID").Value = grdBQUnLinked.Selected.Rows(0).Cells("ProjectID").Text.Trim
                        .Cells("QBDate").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBDate").Text.Trim
                        .Cells("QBInvoiceNum").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBInvoiceNum").Text.Trim
                        ' QuickBooks amounts are parsed as Double, while the application-side
                        ' amounts above are parsed as Decimal. Blank text again leaves the cell
                        ' empty.
                        If grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBSubTotal").Text.Trim <> "" Then .Cells("QBSubTotal").Value = Double.Parse(grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBSubTotal").Text.Trim, Globalization.NumberStyles.Currency)
                        If grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBInvoiceAmt").Text.Trim <> "" Then .Cells("QBInvoiceAmt").Value = Double.Parse(grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBInvoiceAmt").Text.Trim, Globalization.NumberStyles.Currency)
                        .Cells("QBLinkID").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim
                    End With

                Case mdlDecl.DataModule.Payment
                    ' Payments write to transaction_table, matching trans_id against the PayID
                    ' cell.
                    aSQLstring = "UPDATE transaction_table SET QBLinkID = '" & grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim.Replace("'", "''") _
                            & "' WHERE trans_id = '" & grdBQUnLinked.Selected.Rows(0).Cells("PayID").Text.Trim.Replace("'", "''") & "'"
                    clsProcs.funExecuteQuery(aSQLstring)
                    LinkedRow = grdLinked.DisplayLayout.Bands(0).AddNew
                    With LinkedRow
                        .Cells("PayID").Value = grdBQUnLinked.Selected.Rows(0).Cells("PayID").Text.Trim
                        .Cells("Date").Value = grdBQUnLinked.Selected.Rows(0).Cells("Date").Text.Trim
                        ' The same blank check and Currency parsing as the invoice amounts apply,
                        ' so "$50.00" is stored as 50 in a culture using that symbol.
                        If grdBQUnLinked.Selected.Rows(0).Cells("Amount").Text.Trim <> "" Then .Cells("Amount").Value = Decimal.Parse(grdBQUnLinked.Selected.Rows(0).Cells("Amount").Text.Trim, Globalization.NumberStyles.Currency)
                        .Cells("ClientID").Value = grdBQUnLinked.Selected.Rows(0).Cells("ClientID").Text.Trim
                        .Cells("ClientFirstName").Value = grdBQUnLinked.Selected.Rows(0).Cells("ClientFirstName").Text.Trim
                        .Cells("ClientMiddleName").Value = grdBQUnLinked.Selected.Rows(0).Cells("ClientMiddleName").Text.Trim
                        .Cells("ClientLastName").Value = grdBQUnLinked.Selected.Rows(0).Cells("ClientLastName").Text.Trim
                        .Cells("ClientCompany").Value = grdBQUnLinked.Selected.Rows(0).Cells("ClientCompany").Text.Trim
                        .Cells("QBDate").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBDate").Text.Trim
                        If grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBAmount").Text.Trim <> "" Then .Cells("QBAmount").Value = Double.Parse(grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBAmount").Text.Trim, Globalization.NumberStyles.Currency)
                        .Cells("QBClientName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBClientName").Text.Trim
                        .Cells("QBLinkID").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim
                    End With

                Case mdlDecl.DataModule.Project
                    ' Projects update both Project and project_phase. The ProjectID value is used
                    ' as the key for both tables, matched against project_phase_id in the second.
                    aSQLstring = "UPDATE Project SET QBLinkID = '" & grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim.Replace("'", "''") _
                            & "' WHERE Project_id = '" & grdBQUnLinked.Selected.Rows(0).Cells("ProjectID").Text.Trim.Replace("'", "''") & "'"
                    clsProcs.funExecuteQuery(aSQLstring)
                    aSQLstring = "UPDATE project_phase SET QBLinkID = '" & grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim.Replace("'", "''") _
                            & "' WHERE project_phase_id = '" & grdBQUnLinked.Selected.Rows(0).Cells("ProjectID").Text.Trim.Replace("'", "''") & "'"
                    clsProcs.funExecuteQuery(aSQLstring)
                    LinkedRow = grdLinked.DisplayLayout.Bands(0).AddNew
                    With LinkedRow
                        .Cells("ProjectID").Value = grdBQUnLinked.Selected.Rows(0).Cells("ProjectID").Text.Trim
                        .Cells("Name").Value = grdBQUnLinked.Selected.Rows(0).Cells("Name").Text.Trim
                        .Cells("Company").Value = grdBQUnLinked.Selected.Rows(0).Cells("Company").Text.Trim
                        .Cells("FirstName").Value = grdBQUnLinked.Selected.Rows(0).Cells("FirstName").Text.Trim
                        .Cells("MiddleName").Value = grdBQUnLinked.Selected.Rows(0).Cells("MiddleName").Text.Trim
                        .Cells("LastName").Value = grdBQUnLinked.Selected.Rows(0).Cells("LastName").Text.Trim
                        .Cells("ClientID").Value = grdBQUnLinked.Selected.Rows(0).Cells("ClientID").Text.Trim
                        .Cells("QBName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBName").Text.Trim
                        .Cells("QBCompany").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBCompany").Text.Trim
                        .Cells("QBFirstName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBFirstName").Text.Trim
                        .Cells("QBMiddleName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBMiddleName").Text.Trim
                        .Cells("QBLastName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLastName").Text.Trim
                        .Cells("QBLinkID").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim
                        ' QBCustomerName is copied only for projects; no other branch fills it.
                        .Cells("QBCustomerName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBCustomerName").Text.Trim
                    End With

                Case mdlDecl.DataModule.TimeEntry
                    ' Time entries are keyed by the TEID cell, matched against time_expense_id.
                    aSQLstring = "UPDATE time_expense SET QBLinkID = '" & grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim.Replace("'", "''") _
                            & "' WHERE time_expense_id = '" & grdBQUnLinked.Selected.Rows(0).Cells("TEID").Text.Trim.Replace("'", "''") & "'"
                    clsProcs.funExecuteQuery(aSQLstring)
                    LinkedRow = grdLinked.DisplayLayout.Bands(0).AddNew
                    With LinkedRow
                        .Cells("TEID").Value = grdBQUnLinked.Selected.Rows(0).Cells("TEID").Text.Trim
                        .Cells("EmpName").Value = grdBQUnLinked.Selected.Rows(0).Cells("EmpName").Text.Trim
                        .Cells("ActivityDesc").Value = grdBQUnLinked.Selected.Rows(0).Cells("ActivityDesc").Text.Trim
                        .Cells("ProjectName").Value = grdBQUnLinked.Selected.Rows(0).Cells("ProjectName").Text.Trim
                        .Cells("TEDate").Value = grdBQUnLinked.Selected.Rows(0).Cells("TEDate").Text.Trim
                        ' Hours are parsed with the Currency style as well, so "7.50" becomes 7.5.
                        ' A blank value leaves the cell unset.
                        If grdBQUnLinked.Selected.Rows(0).Cells("TEHours").Text.Trim <> "" Then .Cells("TEHours").Value = Double.Parse(grdBQUnLinked.Selected.Rows(0).Cells("TEHours").Text.Trim, Globalization.NumberStyles.Currency)
                        .Cells("QBEmpName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBEmpName").Text.Trim
                        .Cells("QBActivityDesc").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBActivityDesc").Text.Trim
                        .Cells("QBProjectName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBProjectName").Text.Trim
                        .Cells("QBDate").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBDate").Text.Trim
                        If grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBHrs").Text.Trim <> "" Then .Cells("QBHrs").Value = Double.Parse(grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBHrs").Text.Trim, Globalization.NumberStyles.Currency)
                        .Cells("QBLinkID").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim
                    End With

                Case mdlDecl.DataModule.Vendor
                    ' Vendors live in the contact table like clients, but this case writes the
                    ' qb_id column instead of QBLinkID, matched on the VendorID cell.
                    aSQLstring = "UPDATE contact SET qb_id = '" & grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim.Replace("'", "''") _
                            & "' WHERE contact_id = '" & grdBQUnLinked.Selected.Rows(0).Cells("VendorID").Text.Trim.Replace("'", "''") & "'"
                    clsProcs.funExecuteQuery(aSQLstring)
                    LinkedRow = grdLinked.DisplayLayout.Bands(0).AddNew
                    With LinkedRow
                        .Cells("VendorID").Value = grdBQUnLinked.Selected.Rows(0).Cells("VendorID").Text.Trim
                        .Cells("FirstName").Value = grdBQUnLinked.Selected.Rows(0).Cells("FirstName").Text.Trim
                        .Cells("MiddleName").Value = grdBQUnLinked.Selected.Rows(0).Cells("MiddleName").Text.Trim
                        .Cells("LastName").Value = grdBQUnLinked.Selected.Rows(0).Cells("LastName").Text.Trim
                        .Cells("QBName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBName").Text.Trim
                        .Cells("QBFirstName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBFirstName").Text.Trim
                        .Cells("QBMiddleName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBMiddleName").Text.Trim
                        .Cells("QBLastName").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLastName").Text.Trim
                        .Cells("QBLinkID").Value = grdQuickBooksUnLinked.Selected.Rows(0).Cells("QBLinkID").Text.Trim
                    End With
            End Select

            ' The deletions come after the Select because every branch reads Selected.Rows(0) of
            ' both grids. Removing the pair from the unlinked grids keeps them from being offered
            ' for linking again on screen.
            grdBQUnLinked.Selected.Rows(0).Delete()
            grdQuickBooksUnLinked.Selected.Rows(0).Delete()

        Catch ex As Exception
            ' Returns False for any exception thrown while building the SQL, running it, adding
            ' the row, parsing amounts or deleting rows, and the failure is shown.
            clsProcs.subExceptionHandler(ex, True)
            bResult = False
        End Try

        ' True means the selection passed, the updates ran and both grid rows were handled without
        ' an exception.
        Return bResult

    End Function

    ''' <summary>
    ''' Check if the selected QBList is already linked to another row in the selected table
    ''' </summary>
    Friend Shared Function funIsAlredyLinked(ByVal pTablename As String, ByVal pQBLinkID As String) As Boolean
        ' Starts as True, so a failure in the query step leaves the answer as already linked.
        Dim bResult As Boolean = True

        Dim aSQLstring As String = ""
        Dim aCount As String = ""

        ' The table name is compared in upper case, so "client" and "Client" both match. An
        ' unrecognised name leaves the query as an empty string, which is still passed to
        ' funExecuteScalar.
        Select Case pTablename.ToUpper
            Case "CLIENT"
                ' Single quotes in the link ID are doubled, so an ID such as X'9 is searched as
                ' 'X''9'.
                aSQLstring = "SELECT Count(*) FROM Client WHERE QBLinkID = '" & Replace(pQBLinkID, "'", "''") & "';"
            Case "PROJECT"
                aSQLstring = "SELECT Count(*) FROM Project WHERE QBLinkID = '" & Replace(pQBLinkID, "'", "''") & "';"
            Case "EMPLOYEE"
                ' Employees and vendors are both counted in the Employee table. Rows with IsSub
                ' null or 0 count as employees, and rows with IsSub = -1 count as vendors, so a
                ' row holding any other IsSub value matches neither.
                aSQLstring = "SELECT Count(*) FROM Employee WHERE (IsSub IS NULL Or IsSub = 0) AND QBLinkID = '" & Replace(pQBLinkID, "'", "''") & "';"
            Case "VENDOR"
                aSQLstring = "SELECT Count(*) FROM Employee WHERE (IsSub = -1) AND QBLinkID = '" & Replace(pQBLinkID, "'", "''") & "';"
            Case "ACTIVITY"
                aSQLstring = "SELECT Count(*) FROM Activity WHERE QBLinkID = '" & Replace(pQBLinkID, "'", "''") & "';"
            Case "EXPENSE"
                aSQLstring = "SELECT Count(*) FROM Expense WHERE QBLinkID = '" & Replace(pQBLinkID, "'", "''") & "';"
            Case "INVOICE"
                ' Invoices and payments share TransactionTable; a row with a null PayID counts as
                ' an invoice, otherwise as a payment. A link ID used by a payment therefore does
                ' not block the same ID for an invoice.
                aSQLstring = "SELECT Count(*) FROM TransactionTable WHERE (PayID IS NULL) AND QBLinkID = '" & Replace(pQBLinkID, "'", "''") & "';"
            Case "PAYMENT"
                aSQLstring = "SELECT Count(*) FROM TransactionTable WHERE (PayID IS NOT NULL) AND QBLinkID = '" & Replace(pQBLinkID, "'", "''") & "';"
            Case "TIMEENTRY"
                aSQLstring = "SELECT Count(*) FROM TimeEntry WHERE QBLinkID = '" & Replace(pQBLinkID, "'", "''") & "';"
        End Select

        Try

            ' The count comes back as a string; a blank result is treated as zero, so CInt below
            ' does not fail on it.
            aCount = clsProcs.funExecuteScalar(aSQLstring)
            If aCount = "" Then aCount = "0"

            ' Any count of 1 or more means the link ID is already in use, and exactly 0 means it
            ' is free. Text that CInt cannot convert raises an exception and falls into the Catch
            ' block.
            If CInt(aCount) > 0 Then
                'Alredy Linked Previously
                bResult = True
            Else
                bResult = False
            End If

        Catch ex As Exception
            ' Any error, whether from the query, an empty query string or the conversion, reports
            ' the ID as already linked, the same answer a real match would give.
            bResult = True
        End Try

        ' False is returned only when the query ran and counted no matching rows.
        Return bResult

    End Function

#End Region

#End Region

End Class
