' Clears the stored QuickBooks link for each row selected in the linked grid and returns that row
' to two unlinked grids: one for the local record and one for the QuickBooks record. The single
' function uses the data module passed in to choose the table and column layout. For each selected
' row it runs one or more UPDATE statements that blank the link column for the row's key, then
' appends a new row to each unlinked grid, built from the linked row's trimmed cell text. Selected
' rows are removed from the linked grid only after the whole loop succeeds. A failure partway
' therefore leaves the linked grid untouched, while the database updates and unlinked rows already
' made for earlier rows stay in place.
Option Explicit On

Imports Infragistics.Win.UltraWinGrid


Partial Public Class clsIXRERIXProcs

    ''' <summary>
    ''' Returns False without touching the database when nothing is selected, and also when an
    ''' exception is caught. Otherwise it returns True. A dmSelected value that matches none of the
    ''' Case branches does no database work and adds no grid rows, but the selected rows are still
    ''' removed from the linked grid afterwards.
    ''' </summary>
    Friend Shared Function funUnLink(ByVal dmSelected As mdlDecl.DataModule, ByRef grdLinked As Infragistics.Win.UltraWinGrid.UltraGrid, _
                                     ByRef grdBQUnLinked As Infragistics.Win.UltraWinGrid.UltraGrid, _
                                     ByRef grdQuickBooksUnLinked As Infragistics.Win.UltraWinGrid.UltraGrid) As Boolean
        Dim i_Row As Int32
        Dim ultRow As UltraGridRow
        Dim blnCompleted As Boolean
        Dim strSQL As String
        Dim i_DelRow As Integer

        ' Guard for the empty selection: the user is told to pick a record, and the function ends
        ' before any SQL is built.
        If grdLinked.Selected.Rows.Count < 1 Then
            MessageBox.Show("Please select the record that you would like to unlink.", gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

        ' Starts as True, and only the Catch block sets it to False, so the result reflects
        ' whether the loop and the row removal both finished.
        blnCompleted = True
        ' strSQL is reused for every statement and rebuilt from scratch before each
        ' funExecuteQuery call, so no text carries over between rows or tables.
        strSQL = ""

        Try


            ' The upper bound is evaluated once, before the first pass. The selection does not
            ' change during this loop because rows are only deleted afterwards, so index i_Row
            ' stays valid for every row. Three selected rows give passes 0, 1 and 2.
            For i_Row = 0 To grdLinked.Selected.Rows.Count - 1

                Select Case dmSelected

                    ' The same ActivityID is used to blank QBLinkID in both pref_job_codes and
                    ' project_job_code. An UPDATE whose WHERE matches nothing changes zero rows,
                    ' so an ID present in only one table clears just that one. Single quotes in
                    ' the ID are doubled before being placed inside the literal, so O'Neil becomes
                    ' O''Neil.
                    Case mdlDecl.DataModule.Activity
                        ' Remove the QuickBooks link ID
                        strSQL = "UPDATE pref_job_codes SET QBLinkID = '' WHERE pref_job_code_id = '" & _
                                 grdLinked.Selected.Rows(i_Row).Cells("ActivityID").Text.Trim.Replace("'", "''") & "'"
                        clsProcs.funExecuteQuery(strSQL)
                        strSQL = "UPDATE project_job_code SET QBLinkID = '' WHERE project_job_code_id = '" & _
                                 grdLinked.Selected.Rows(i_Row).Cells("ActivityID").Text.Trim.Replace("'", "''") & "'"
                        clsProcs.funExecuteQuery(strSQL)
                        ' Add the record to the QuickBooks UnLinked grid
                        ultRow = grdBQUnLinked.DisplayLayout.Bands(0).AddNew
                        ' AddNew on band 0 appends a fresh row to the local-side unlinked grid and
                        ' returns it. The row then receives the linked row's local columns as
                        ' trimmed text.
                        With ultRow
                            .Cells("ActivityID").Value = grdLinked.Selected.Rows(i_Row).Cells("ActivityID").Text.Trim()
                            .Cells("Description").Value = grdLinked.Selected.Rows(i_Row).Cells("Description").Text.Trim()
                        End With
                        ' The QuickBooks-side half of the same linked row goes into the second
                        ' grid, keeping its QBLinkID value. The record can therefore be matched
                        ' again later even though the database column is now blank.
                        ultRow = grdQuickBooksUnLinked.DisplayLayout.Bands(0).AddNew
                        With ultRow
                            .Cells("QBName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBName").Text.Trim()
                            .Cells("QBLinkID").Value = grdLinked.Selected.Rows(i_Row).Cells("QBLinkID").Text.Trim()
                        End With

                    ' Clients are keyed by ClientID against the contact table. Unlike the Activity
                    ' statements, this one ends with a semicolon, which the SQL text accepts as a
                    ' statement terminator.
                    Case mdlDecl.DataModule.Client
                        ' Remove the QuickBooks Link ID
                        strSQL = "UPDATE contact SET QBLinkID = '' WHERE contact_id = '" & _
                                 grdLinked.Selected.Rows(i_Row).Cells("ClientID").Text.Trim.Replace("'", "''") & "';"
                        clsProcs.funExecuteQuery(strSQL)
                        ' Add the record to the QuickBooks UnLinked grid
                        ultRow = grdBQUnLinked.DisplayLayout.Bands(0).AddNew
                        With ultRow
                            .Cells("ClientID").Value = grdLinked.Selected.Rows(i_Row).Cells("ClientID").Text.Trim
                            .Cells("FirstName").Value = grdLinked.Selected.Rows(i_Row).Cells("FirstName").Text.Trim
                            .Cells("MiddleName").Value = grdLinked.Selected.Rows(i_Row).Cells("MiddleName").Text.Trim
                            .Cells("LastName").Value = grdLinked.Selected.Rows(i_Row).Cells("LastName").Text.Trim
                            .Cells("Company").Value = grdLinked.Selected.Rows(i_Row).Cells("Company").Text.Trim
                        End With
                        ' The QuickBooks client row keeps the full name parts and company
                        ' alongside QBName and QBLinkID, mirroring the local FirstName,
                        ' MiddleName, LastName and Company columns added just above.
                        ultRow = grdQuickBooksUnLinked.DisplayLayout.Bands(0).AddNew
                        With ultRow
                            .Cells("QBName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBName").Text.Trim()
                            .Cells("QBFirstName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBFirstName").Text.Trim()
                            .Cells("QBMiddleName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBMiddleName").Text.Trim()
                            .Cells("QBLastName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBLastName").Text.Trim()
                            .Cells("QBCompany").Value = grdLinked.Selected.Rows(i_Row).Cells("QBCompany").Text.Trim()
                            .Cells("QBLinkID").Value = grdLinked.Selected.Rows(i_Row).Cells("QBLinkID").Text.Trim
                        End With

                    ' An employee's link is blanked in three tables, [USER_TABLE], USER_HR and
                    ' user_contact, all keyed by user_ID taken from the EmployeeID cell. The three
                    ' statements run separately, one after another. If a later one throws, the
                    ' earlier ones have already executed.
                    Case mdlDecl.DataModule.Employee
                        ' Remove the QuickBooks Link ID
                        strSQL = "UPDATE [USER_TABLE] SET QBLinkID = '' WHERE user_ID = '" & _
                                 grdLinked.Selected.Rows(i_Row).Cells("EmployeeID").Text.Trim.Replace("'", "''") & "';"
                        clsProcs.funExecuteQuery(strSQL)
                        strSQL = "UPDATE USER_HR SET QBLinkID = '' WHERE user_ID = '" & _
                                 grdLinked.Selected.Rows(i_Row).Cells("EmployeeID").Text.Trim.Replace("'", "''") & "';"
                        clsProcs.funExecuteQuery(strSQL)
                        strSQL = "UPDATE user_contact SET QBLinkID = '' WHERE user_ID = '" & _
                                 grdLinked.Selected.Rows(i_Row).Cells("EmployeeID").Text.Trim.Replace("'", "''") & "';"
                        clsProcs.funExecuteQuery(strSQL)
                        ' Add the record to the QuickBooks UnLinked grid
                        ultRow = grdBQUnLinked.DisplayLayout.Bands(0).AddNew
                        With ultRow
                            .Cells("EmployeeID").Value = grdLinked.Selected.Rows(i_Row).Cells("EmployeeID").Text.Trim
                            .Cells("FirstName").Value = grdLinked.Selected.Rows(i_Row).Cells("FirstName").Text.Trim
                            .Cells("MiddleName").Value = grdLinked.Selected.Rows(i_Row).Cells("MiddleName").Text.Trim
                            .Cells("LastName").Value = grdLinked.Selected.Rows(i_Row).Cells("LastName").Text.Trim
                        End With
                        ' The QuickBooks employee row gets name parts and QBLinkID only. No QBName
                        ' column is set here, unlike the Activity, Client and Expense branches.
                        ultRow = grdQuickBooksUnLinked.DisplayLayout.Bands(0).AddNew
                        With ultRow
                            .Cells("QBFirstName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBFirstName").Text.Trim
                            .Cells("QBMiddleName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBMiddleName").Text.Trim
                            .Cells("QBLastName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBLastName").Text.Trim
                            .Cells("QBLinkID").Value = grdLinked.Selected.Rows(i_Row).Cells("QBLinkID").Text.Trim
                        End With

                    ' Expenses are located by the account_code_ID cell. The local unlinked row
                    ' gets both Account_Code_ID and ExpenseID, so the grid must carry both
                    ' columns.
                    Case mdlDecl.DataModule.Expense
                        ' Remove the QuickBooks Link ID
                        strSQL = "UPDATE account_code SET QBLinkID = '' WHERE account_code_ID = '" & _
                                 grdLinked.Selected.Rows(i_Row).Cells("account_code_ID").Text.Trim.Replace("'", "''") & "'"
                        clsProcs.funExecuteQuery(strSQL)
                        ' Add the record to the QuickBooks UnLinked grid
                        ultRow = grdBQUnLinked.DisplayLayout.Bands(0).AddNew
                        With ultRow
                            .Cells("Account_Code_ID").Value = grdLinked.Selected.Rows(i_Row).Cells("Account_Code_ID").Text.Trim
                            .Cells("ExpenseID").Value = grdLinked.Selected.Rows(i_Row).Cells("ExpenseID").Text.Trim()
                            .Cells("Description").Value = grdLinked.Selected.Rows(i_Row).Cells("Description").Text.Trim()
                        End With
                        ultRow = grdQuickBooksUnLinked.DisplayLayout.Bands(0).AddNew
                        With ultRow
                            .Cells("QBName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBName").Text.Trim()
                            .Cells("QBLinkID").Value = grdLinked.Selected.Rows(i_Row).Cells("QBLinkID").Text.Trim()
                        End With

                    ' Invoices are keyed by the TransactionID cell, which is matched against
                    ' invoice_id in the invoice table.
                    Case mdlDecl.DataModule.Invoice
                        ' Remove the QuickBooks Link ID
                        strSQL = "UPDATE invoice SET QBLinkID = '' WHERE invoice_id = '" & _
                                 grdLinked.Selected.Rows(i_Row).Cells("TransactionID").Text.Trim.Replace("'", "''") & "'"
                        clsProcs.funExecuteQuery(strSQL)
                        ' Add the record to the QuickBooks UnLinked grid
                        ultRow = grdBQUnLinked.DisplayLayout.Bands(0).AddNew
                        With ultRow
                            .Cells("TransactionID").Value = grdLinked.Selected.Rows(i_Row).Cells("TransactionID").Text.Trim
                            .Cells("Date").Value = grdLinked.Selected.Rows(i_Row).Cells("Date").Text.Trim()
                            .Cells("InvoiceNum").Value = grdLinked.Selected.Rows(i_Row).Cells("InvoiceNum").Text.Trim()
                            ' Amount cells are parsed only when their trimmed text is non-empty. A
                            ' blank amount leaves the new cell unset instead of failing.
                            ' NumberStyles.Currency accepts the current culture's currency symbol
                            ' and thousands separators, so under a US culture "$1,234.50" becomes
                            ' 1234.50. Text that still cannot be parsed throws, which is handled
                            ' by the Catch below.
                            If grdLinked.Selected.Rows(i_Row).Cells("ServiceAmt").Text.Trim() <> "" Then
                                .Cells("ServiceAmt").Value = Decimal.Parse(grdLinked.Selected.Rows(i_Row).Cells("ServiceAmt").Text.Trim(), System.Globalization.NumberStyles.Currency)
                            End If
                            If grdLinked.Selected.Rows(i_Row).Cells("InvoiceAmt").Text.Trim() <> "" Then
                                .Cells("InvoiceAmt").Value = Decimal.Parse(grdLinked.Selected.Rows(i_Row).Cells("InvoiceAmt").Text.Trim(), System.Globalization.NumberStyles.Currency)
                            End If
                            .Cells("ProjectID").Value = grdLinked.Selected.Rows(i_Row).Cells("ProjectID").Text.Trim()
                        End With
                        ultRow = grdQuickBooksUnLinked.DisplayLayout.Bands(0).AddNew
                        With ultRow
                            .Cells("QBDate").Value = grdLinked.Selected.Rows(i_Row).Cells("QBDate").Text.Trim
                            .Cells("QBInvoiceNum").Value = grdLinked.Selected.Rows(i_Row).Cells("QBInvoiceNum").Text.Trim()
                            ' QuickBooks-side totals are parsed as Double, while the local amounts
                            ' above use Decimal. The same blank-skip and currency-style rules
                            ' apply.
                            If grdLinked.Selected.Rows(i_Row).Cells("QBSubTotal").Text.Trim() <> "" Then
                                .Cells("QBSubTotal").Value = Double.Parse(grdLinked.Selected.Rows(i_Row).Cells("QBSubTotal").Text.Trim(), System.Globalization.NumberStyles.Currency)
                            End If
                            If grdLinked.Selected.Rows(i_Row).Cells("QBInvoiceAmt").Text.Trim() <> "" Then
                                .Cells("QBInvoiceAmt").Value = Double.Parse(grdLinked.Selected.Rows(i_Row).Cells("QBInvoiceAmt").Text.Trim(), System.Globalization.NumberStyles.Currency)
                            End If
                            .Cells("QBLinkID").Value = grdLinked.Selected.Rows(i_Row).Cells("QBLinkID").Text.Trim()
                        End With

                    ' Payments are keyed by the PayID cell, which is matched against trans_id in
                    ' transaction_table.
                    Case mdlDecl.DataModule.Payment
                        ' Remove the QuickBooks Link ID
                        strSQL = "UPDATE transaction_table SET QBLinkID = '' WHERE trans_id = '" & _
                                 grdLinked.Selected.Rows(i_Row).Cells("PayID").Text.Trim.Replace("'", "''") & "'"
                        clsProcs.funExecuteQuery(strSQL)
                        ' Add the record to the QuickBooks UnLinked grid
                        ultRow = grdBQUnLinked.DisplayLayout.Bands(0).AddNew
                        With ultRow
                            .Cells("PayID").Value = grdLinked.Selected.Rows(i_Row).Cells("PayID").Text.Trim
                            .Cells("Date").Value = grdLinked.Selected.Rows(i_Row).Cells("Date").Text.Trim
                            ' The payment amount follows the same pattern as the invoice amounts:
                            ' skipped when blank, Decimal with currency parsing otherwise. The
                            ' client identity columns that follow are copied as plain trimmed
                            ' text.
                            If grdLinked.Selected.Rows(i_Row).Cells("Amount").Text.Trim() <> "" Then
                                .Cells("Amount").Value = Decimal.Parse(grdLinked.Selected.Rows(i_Row).Cells("Amount").Text.Trim(), System.Globalization.NumberStyles.Currency)
                            End If
                            .Cells("ClientID").Value = grdLinked.Selected.Rows(i_Row).Cells("ClientID").Text.Trim
                            .Cells("ClientFirstName").Value = grdLinked.Selected.Rows(i_Row).Cells("ClientFirstName").Text.Trim
                            .Cells("ClientMiddleName").Value = grdLinked.Selected.Rows(i_Row).Cells("ClientMiddleName").Text.Trim
                            .Cells("ClientLastName").Value = grdLinked.Selected.Rows(i_Row).Cells("ClientLastName").Text.Trim
                            .Cells("ClientCompany").Value = grdLinked.Selected.Rows(i_Row).Cells("ClientCompany").Text.Trim
                        End With
                        ultRow = grdQuickBooksUnLinked.DisplayLayout.Bands(0).AddNew
                        With ultRow
                            .Cells("QBDate").Value = grdLinked.Selected.Rows(i_Row).Cells("QBDate").Text.Trim()
                            If grdLinked.Selected.Rows(i_Row).Cells("QBAmount").Text.Trim() <> "" Then
                                .Cells("QBAmount").Value = Double.Parse(grdLinked.Selected.Rows(i_Row).Cells("QBAmount").Text.Trim(), System.Globalization.NumberStyles.Currency)
                            End If
                            .Cells("QBClientName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBClientName").Text.Trim()
                            .Cells("QBLinkID").Value = grdLinked.Selected.Rows(i_Row).Cells("QBLinkID").Text.Trim()
                        End With

                    ' The ProjectID cell is used as the key for both Project and project_phase. A
                    ' phase row is cleared only when its project_phase_id equals that value;
                    ' otherwise the second UPDATE changes nothing.
                    Case mdlDecl.DataModule.Project
                        ' Remove the QuickBooks Link ID
                        strSQL = "UPDATE Project SET QBLinkID = '' WHERE Project_id = '" & _
                                 grdLinked.Selected.Rows(i_Row).Cells("ProjectID").Text.Trim.Replace("'", "''") & "'"
                        clsProcs.funExecuteQuery(strSQL)
                        strSQL = "UPDATE project_phase SET QBLinkID = '' WHERE project_phase_id = '" & _
                                 grdLinked.Selected.Rows(i_Row).Cells("ProjectID").Text.Trim.Replace("'", "''") & "'"
                        clsProcs.funExecuteQuery(strSQL)
                        ' Add the record to the QuickBooks UnLinked grid
                        ultRow = grdBQUnLinked.DisplayLayout.Bands(0).AddNew
                        With ultRow
                            .Cells("ProjectID").Value = grdLinked.Selected.Rows(i_Row).Cells("ProjectID").Text.Trim
                            .Cells("Name").Value = grdLinked.Selected.Rows(i_Row).Cells("Name").Text.Trim()
                            .Cells("Company").Value = grdLinked.Selected.Rows(i_Row).Cells("Company").Text.Trim()
                            .Cells("FirstName").Value = grdLinked.Selected.Rows(i_Row).Cells("FirstName").Text.Trim()
                            .Cells("MiddleName").Value = grdLinked.Selected.Rows(i_Row).Cells("MiddleName").Text.Trim()
                            .Cells("LastName").Value = grdLinked.Selected.Rows(i_Row).Cells("LastName").Text.Trim()
                            .Cells("ClientID").Value = grdLinked.Selected.Rows(i_Row).Cells("ClientID").Text.Trim()
                        End With
                        ' Besides the name and company parts, the QuickBooks project row also
                        ' carries QBCustomerName, which no other branch writes.
                        ultRow = grdQuickBooksUnLinked.DisplayLayout.Bands(0).AddNew
                        With ultRow
                            .Cells("QBName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBName").Text.Trim()
                            .Cells("QBCompany").Value = grdLinked.Selected.Rows(i_Row).Cells("QBCompany").Text.Trim()
                            .Cells("QBFirstName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBFirstName").Text.Trim()
                            .Cells("QBMiddleName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBMiddleName").Text.Trim()
                            .Cells("QBLastName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBLastName").Text.Trim()
                            .Cells("QBLinkID").Value = grdLinked.Selected.Rows(i_Row).Cells("QBLinkID").Text.Trim()
                            .Cells("QBCustomerName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBCustomerName").Text.Trim()
                        End With

                    ' Time entries are keyed by the TEID cell, which is matched against
                    ' time_expense_id in Time_Expense.
                    Case mdlDecl.DataModule.TimeEntry
                        ' Remove the QuickBooks Link ID
                        strSQL = "UPDATE Time_Expense SET QBLinkID = '' WHERE time_expense_id = '" & _
                                 grdLinked.Selected.Rows(i_Row).Cells("TEID").Text.Trim.Replace("'", "''") & "'"
                        clsProcs.funExecuteQuery(strSQL)
                        ' Add the record to the QuickBooks UnLinked grid
                        ultRow = grdBQUnLinked.DisplayLayout.Bands(0).AddNew
                        With ultRow
                            .Cells("TEID").Value = grdLinked.Selected.Rows(i_Row).Cells("TEID").Text.Trim
                            .Cells("EmpName").Value = grdLinked.Selected.Rows(i_Row).Cells("EmpName").Text.Trim()
                            .Cells("ActivityDesc").Value = grdLinked.Selected.Rows(i_Row).Cells("ActivityDesc").Text.Trim()
                            .Cells("ProjectName").Value = grdLinked.Selected.Rows(i_Row).Cells("ProjectName").Text.Trim()
                            .Cells("TEDate").Value = grdLinked.Selected.Rows(i_Row).Cells("TEDate").Text.Trim()
                            ' Hours are parsed as Double using the currency style, which also
                            ' accepts a plain decimal figure. For example, "7.5" becomes 7.5. A
                            ' blank hours cell is skipped, as with the amounts.
                            If grdLinked.Selected.Rows(i_Row).Cells("TEHours").Text.Trim() <> "" Then
                                .Cells("TEHours").Value = Double.Parse(grdLinked.Selected.Rows(i_Row).Cells("TEHours").Text.Trim(), System.Globalization.NumberStyles.Currency)
                            End If
                        End With
                        ultRow = grdQuickBooksUnLinked.DisplayLayout.Bands(0).AddNew
                        With ultRow
                            .Cells("QBEmpName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBEmpName").Text.Trim()
                            .Cells("QBActivityDesc").Value = grdLinked.Selected.Rows(i_Row).Cells("QBActivityDesc").Text.Trim()
                            .Cells("QBProjectName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBProjectName").Text.Trim()
                            .Cells("QBDate").Value = grdLinked.Selected.Rows(i_Row).Cells("QBDate").Text.Trim()
                            ' The QuickBooks hours value follows the same blank-skip and parse
                            ' rules as the local hours above.
                            If grdLinked.Selected.Rows(i_Row).Cells("QBHrs").Text.Trim() <> "" Then
                                .Cells("QBHrs").Value = Double.Parse(grdLinked.Selected.Rows(i_Row).Cells("QBHrs").Text.Trim(), System.Globalization.NumberStyles.Currency)
                            End If
                            .Cells("QBLinkID").Value = grdLinked.Selected.Rows(i_Row).Cells("QBLinkID").Text.Trim()
                        End With

                    ' Vendors are stored in the same contact table as clients, but this branch
                    ' blanks the qb_id column, not QBLinkID. The key comes from the VendorID cell.
                    Case mdlDecl.DataModule.Vendor
                        ' Remove the QuickBooks Link ID
                        strSQL = "UPDATE contact SET qb_id = '' WHERE contact_id = '" & _
                                 grdLinked.Selected.Rows(i_Row).Cells("VendorID").Text.Trim.Replace("'", "''") & "'"
                        clsProcs.funExecuteQuery(strSQL)
                        ' Add the record to the QuickBooks UnLinked grid
                        ultRow = grdBQUnLinked.DisplayLayout.Bands(0).AddNew
                        With ultRow
                            .Cells("VendorID").Value = grdLinked.Selected.Rows(i_Row).Cells("VendorID").Text.Trim
                            .Cells("FirstName").Value = grdLinked.Selected.Rows(i_Row).Cells("FirstName").Text.Trim
                            .Cells("MiddleName").Value = grdLinked.Selected.Rows(i_Row).Cells("MiddleName").Text.Trim
                            .Cells("LastName").Value = grdLinked.Selected.Rows(i_Row).Cells("LastName").Text.Trim
                        End With
                        ' The vendor's QuickBooks row gets name parts and QBLinkID only, the same
                        ' shape as the employee branch.
                        ultRow = grdQuickBooksUnLinked.DisplayLayout.Bands(0).AddNew
                        With ultRow
                            .Cells("QBFirstName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBFirstName").Text.Trim
                            .Cells("QBMiddleName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBMiddleName").Text.Trim
                            .Cells("QBLastName").Value = grdLinked.Selected.Rows(i_Row).Cells("QBLastName").Text.Trim
                            .Cells("QBLinkID").Value = grdLinked.Selected.Rows(i_Row).Cells("QBLinkID").Text.Trim
                        End With
                End Select

            Next i_Row

            ' remove the rows from the grid
            For i_DelRow = 0 To grdLinked.Selected.Rows.Count - 1
                ' Index 0 is deleted on each pass, relying on each Delete taking that row out of
                ' the selection so the next selected row moves to index 0. The count is fixed when
                ' the loop starts. For example, with three selected rows there are three passes,
                ' and each removes whichever selected row is currently first.
                grdLinked.Selected.Rows(0).Delete()
            Next i_DelRow

        Catch ex As Exception
            ' Any exception from the SQL calls, from cell access or from a parse ends the whole
            ' loop at that row. Rows handled before it keep their cleared links and added unlinked
            ' rows. The delete loop is skipped entirely, so every selected row stays in the linked
            ' grid.
            clsProcs.subExceptionHandler(ex, True)
            blnCompleted = False
        End Try

        ' The result is returned by assigning to the function name, so the value reaching the
        ' caller is whatever blnCompleted holds after the Try block.
        funUnLink = blnCompleted

    End Function


End Class
