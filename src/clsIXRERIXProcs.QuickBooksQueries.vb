' Fetches lists and transactions from the open QuickBooks company through QBFC, and works out an
' invoice amount from the figures an invoice record carries. Each fetch builds one message set
' from the shared session manager and from the country and version fields held on QBVars.QB. It
' appends a single query, sends it with DoRequests and reads the first response back. A status of
' 0 yields the typed return list, while status 1, any other status and any exception caught while
' sending or reading all show a message and give Nothing. Callers therefore need a connected
' session before calling, and must check each result for Nothing before walking it.
Option Strict Off
Option Explicit On

Imports QBFC5Lib

Partial Public Class clsIXRERIXProcs

    ''' <summary>
    ''' gets the invoice amount (based on what the ui does)
    ''' </summary>
    Private Shared Function funGetInvoiceAmount(ByVal objInvoiceRet As QBFC5Lib.IInvoiceRet) As Double

        ' Both totals start at zero, so an invoice with none of the three amounts set returns 0.
        Dim dbInvoiceAmount As Double = 0
        Dim dbRemainingAmount As Double = 0

        ' Each amount is read only when it is present, and a missing one adds nothing to the sum.
        ' For example, no subtotal, no applied amount and a balance of 25 give 0 + (0 + 25) = 25.
        If Not objInvoiceRet.Subtotal Is Nothing Then
            dbInvoiceAmount = objInvoiceRet.Subtotal.GetValue
            ' Remaining starts at minus the subtotal, so the subtotal drops out of the final sum
            ' below.
            dbRemainingAmount = -1 * objInvoiceRet.Subtotal.GetValue
        End If

        ' AppliedAmount is subtracted, so a negative applied value raises the result. An applied
        ' value of -40 adds 40 to it.
        If Not objInvoiceRet.AppliedAmount Is Nothing Then
            dbRemainingAmount = dbRemainingAmount + (-1 * objInvoiceRet.AppliedAmount.GetValue)
        End If

        ' BalanceRemaining is added as it stands, so an invoice whose balance is 0 and whose
        ' applied amount is 0 returns 0.
        If Not objInvoiceRet.BalanceRemaining Is Nothing Then
            dbRemainingAmount = dbRemainingAmount + objInvoiceRet.BalanceRemaining.GetValue
        End If

        ' The subtotal is added here and was subtracted above, so the two cancel. The result is
        ' always BalanceRemaining minus AppliedAmount. For example, subtotal 100, applied -40 and
        ' balance 60 give 100 + (-100 + 40 + 60) = 100.
        Return dbInvoiceAmount + dbRemainingAmount

    End Function

    ''' <summary>
    ''' gets employees
    ''' </summary>
    Private Shared Function funGetEmployees() As QBFC5Lib.IEmployeeRetList

        ' The request takes its country and version numbers from the shared QBVars.QB object, so
        ' it matches whatever session was set up there. This call and the query setup below sit
        ' outside the Try, so a failure here reaches the caller rather than the exception handler.
        Dim objMsgRequest As IMsgSetRequest = QBVars.QB.SessionManager.CreateMsgSetRequest(QBVars.QB.Country, QBVars.QB.MajorVer, QBVars.QB.MinorVer)

        Dim objEmployeeQuery As IEmployeeQuery
        objEmployeeQuery = objMsgRequest.AppendEmployeeQueryRq()
        ' asAll brings back inactive employees as well as active ones, so callers see every
        ' employee record in the company file.
        objEmployeeQuery.ORListQuery.ListFilter.ActiveStatus.SetValue(ENActiveStatus.asAll)

        Try
            Dim objResponse As IResponse

            ' DoRequests sends the whole message set at once. Because only one query was appended,
            ' the response list holds one response, and index 0 is it.
            Dim objMsgResponse As IMsgSetResponse = QBVars.QB.SessionManager.DoRequests(objMsgRequest)
            Dim objResponseList As IResponseList = objMsgResponse.ResponseList
            objResponse = objResponseList.GetAt(0)

            ' Status 0 means the query succeeded and Detail holds the returned list. The cast
            ' turns that Detail object into the typed employee list the function returns.
            If objResponse.StatusCode = 0 Then
                Return CType(objResponse.Detail, IEmployeeRetList)
            ElseIf objResponse.StatusCode = 1 Then
                MessageBox.Show("There are no Employees" & vbCr & "in the QuickBooks company file.", gs_AppName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return Nothing
            Else
                MessageBox.Show("Problem was encountered while getting" & vbCr & "Employee list from QuickBooks.", _
                                gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return Nothing
            End If


        Catch ex As Exception
            ' An exception is shown, as a failed status is, and returns Nothing.
            clsProcs.subExceptionHandler(ex, True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' gets customers
    ''' </summary>
    Private Shared Function funGetCustomers() As QBFC5Lib.ICustomerRetList

        ' Follows the same build, send and read steps as the employee fetch. The only differences
        ' are the query type and the path to its filter.
        Dim objMsgRequest As IMsgSetRequest = QBVars.QB.SessionManager.CreateMsgSetRequest(QBVars.QB.Country, QBVars.QB.MajorVer, QBVars.QB.MinorVer)

        Dim objCustomerQuery As ICustomerQuery
        objCustomerQuery = objMsgRequest.AppendCustomerQueryRq()
        ' Customers use their own filter path, ORCustomerListQuery.CustomerListFilter, instead of
        ' the plain ORListQuery, again with asAll so inactive entries are included.
        objCustomerQuery.ORCustomerListQuery.CustomerListFilter.ActiveStatus.SetValue(ENActiveStatus.asAll)

        Try
            Dim objResponse As IResponse

            Dim objMsgResponse As IMsgSetResponse = QBVars.QB.SessionManager.DoRequests(objMsgRequest)
            Dim objResponseList As IResponseList = objMsgResponse.ResponseList
            objResponse = objResponseList.GetAt(0)

            If objResponse.StatusCode = 0 Then
                ' A successful reply is cast to the customer list. The messages below name
                ' Customers and Jobs together as one list.
                Return CType(objResponse.Detail, ICustomerRetList)
            ElseIf objResponse.StatusCode = 1 Then
                MessageBox.Show("There are no Customers/Jobs" & vbCr & _
                                "in the QuickBooks company file.", gs_AppName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return Nothing
            Else
                MessageBox.Show("Problem was encountered while getting" & vbCr & "Customer/Job list from QuickBooks.", _
                                gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return Nothing
            End If

        Catch ex As Exception
            ' As in every fetch here, the exception is handed to subExceptionHandler with True as
            ' its second argument before Nothing is returned.
            clsProcs.subExceptionHandler(ex, True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' gets vendors
    ''' </summary>
    Private Shared Function funGetVendors() As QBFC5Lib.IVendorRetList

        ' Same single-query pattern, this time for vendors.
        Dim objMsgRequest As IMsgSetRequest = QBVars.QB.SessionManager.CreateMsgSetRequest(QBVars.QB.Country, QBVars.QB.MajorVer, QBVars.QB.MinorVer)

        Dim objVendorQuery As IVendorQuery
        objVendorQuery = objMsgRequest.AppendVendorQueryRq()
        ' Vendors also have their own filter path, ORVendorListQuery.VendorListFilter, with asAll
        ' so inactive vendors come back too.
        objVendorQuery.ORVendorListQuery.VendorListFilter.ActiveStatus.SetValue(ENActiveStatus.asAll)

        Try
            Dim objResponse As IResponse

            Dim objMsgResponse As IMsgSetResponse = QBVars.QB.SessionManager.DoRequests(objMsgRequest)
            Dim objResponseList As IResponseList = objMsgResponse.ResponseList
            objResponse = objResponseList.GetAt(0)

            If objResponse.StatusCode = 0 Then
                ' The vendor list is returned as it came back, with no sorting or filtering
                ' applied afterward.
                Return CType(objResponse.Detail, IVendorRetList)
            ElseIf objResponse.StatusCode = 1 Then
                MessageBox.Show("There are no Vendors" & vbCr & "in the QuickBooks company file.", gs_AppName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return Nothing
            Else
                MessageBox.Show("Problem was encountered while getting" & vbCr & "Vendor list from QuickBooks.", _
                                gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return Nothing
            End If

        Catch ex As Exception
            clsProcs.subExceptionHandler(ex, True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' gets time list activities
    ''' </summary>
    Private Shared Function funGetActivities() As QBFC5Lib.IItemServiceRetList

        ' What this function returns as activities are the service items of the company file,
        ' fetched with the same single-query pattern.
        Dim objMsgRequest As IMsgSetRequest = QBVars.QB.SessionManager.CreateMsgSetRequest(QBVars.QB.Country, QBVars.QB.MajorVer, QBVars.QB.MinorVer)

        Dim objItemServiceQuery As IItemServiceQuery
        objItemServiceQuery = objMsgRequest.AppendItemServiceQueryRq()
        ' Service items use the generic ORListQuery filter, as employees do, and asAll includes
        ' inactive items.
        objItemServiceQuery.ORListQuery.ListFilter.ActiveStatus.SetValue(ENActiveStatus.asAll)

        Try
            Dim objResponse As IResponse

            Dim objMsgResponse As IMsgSetResponse = QBVars.QB.SessionManager.DoRequests(objMsgRequest)
            Dim objResponseList As IResponseList = objMsgResponse.ResponseList
            objResponse = objResponseList.GetAt(0)

            If objResponse.StatusCode = 0 Then
                ' A success returns the service item list. The empty case and the failure case
                ' each show their own message naming service items.
                Return CType(objResponse.Detail, IItemServiceRetList)
            ElseIf objResponse.StatusCode = 1 Then
                MessageBox.Show("There are no Service Items" & vbCr & "in the QuickBooks company file.", gs_AppName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return Nothing
            Else
                MessageBox.Show("Problem was encountered while getting" & vbCr & "Service Items from QuickBooks.", _
                                gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return Nothing
            End If

        Catch ex As Exception
            clsProcs.subExceptionHandler(ex, True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' gets expense codes (other charge items)
    ''' </summary>
    Private Shared Function funGetExpenseCodes() As QBFC5Lib.IItemOtherChargeRetList

        ' Expense codes come from the other charge item list, fetched the same way as the service
        ' items.
        Dim objMsgRequest As IMsgSetRequest = QBVars.QB.SessionManager.CreateMsgSetRequest(QBVars.QB.Country, QBVars.QB.MajorVer, QBVars.QB.MinorVer)

        Dim objItemOtherChargeQuery As IItemOtherChargeQuery
        objItemOtherChargeQuery = objMsgRequest.AppendItemOtherChargeQueryRq()
        ' The generic ORListQuery filter with asAll returns other charge items whether they are
        ' active or not.
        objItemOtherChargeQuery.ORListQuery.ListFilter.ActiveStatus.SetValue(ENActiveStatus.asAll)

        Try
            Dim objResponse As IResponse

            Dim objMsgResponse As IMsgSetResponse = QBVars.QB.SessionManager.DoRequests(objMsgRequest)
            Dim objResponseList As IResponseList = objMsgResponse.ResponseList
            objResponse = objResponseList.GetAt(0)

            If objResponse.StatusCode = 0 Then
                Return CType(objResponse.Detail, IItemOtherChargeRetList)
            ElseIf objResponse.StatusCode = 1 Then
                MessageBox.Show("There are no Other Charge Items" & vbCr & "in the QuickBooks company file.", gs_AppName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return Nothing
            Else
                MessageBox.Show("Problem was encountered while getting" & vbCr & "Other Charge Items from QuickBooks.", _
                                gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return Nothing
            End If

        Catch ex As Exception
            clsProcs.subExceptionHandler(ex, True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' time list
    ''' </summary>
    Private Shared Function funGetTimeEntries() As QBFC5Lib.ITimeTrackingRetList

        Dim objMsgRequest As IMsgSetRequest = QBVars.QB.SessionManager.CreateMsgSetRequest(QBVars.QB.Country, QBVars.QB.MajorVer, QBVars.QB.MinorVer)

        Dim objTimeTrackingQuery As ITimeTrackingQuery
        ' Unlike the list fetches above, no filter is set on this query, so it goes out with the
        ' library's default selection of time records.
        objTimeTrackingQuery = objMsgRequest.AppendTimeTrackingQueryRq()

        Try
            Dim objResponse As IResponse

            Dim objMsgResponse As IMsgSetResponse = QBVars.QB.SessionManager.DoRequests(objMsgRequest)
            Dim objResponseList As IResponseList = objMsgResponse.ResponseList
            objResponse = objResponseList.GetAt(0)

            If objResponse.StatusCode = 0 Then
                ' Status 0 hands back the time tracking list. Status 1 reports that no time
                ' records exist.
                Return CType(objResponse.Detail, ITimeTrackingRetList)
            ElseIf objResponse.StatusCode = 1 Then
                MessageBox.Show("There are no Time records" & vbCr & "in the QuickBooks company file.", gs_AppName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return Nothing
            Else
                MessageBox.Show("Problem was encountered while getting" & vbCr & "Time records from QuickBooks.", _
                                gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return Nothing
            End If

        Catch ex As Exception
            clsProcs.subExceptionHandler(ex, True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' gets invoices
    ''' </summary>
    Private Shared Function funGetInvoices() As QBFC5Lib.IInvoiceRetList

        Dim objMsgRequest As IMsgSetRequest = QBVars.QB.SessionManager.CreateMsgSetRequest(QBVars.QB.Country, QBVars.QB.MajorVer, QBVars.QB.MinorVer)

        Dim objInvoiceQuery As IInvoiceQuery
        ' The invoice query also has no filter or date range set, so the size of its result
        ' depends on the company file. The items of the returned list are the IInvoiceRet records
        ' that funGetInvoiceAmount takes.
        objInvoiceQuery = objMsgRequest.AppendInvoiceQueryRq()

        Try
            Dim objResponse As IResponse

            Dim objMsgResponse As IMsgSetResponse = QBVars.QB.SessionManager.DoRequests(objMsgRequest)
            Dim objResponseList As IResponseList = objMsgResponse.ResponseList
            objResponse = objResponseList.GetAt(0)

            If objResponse.StatusCode = 0 Then
                ' On success the invoice list is returned. The empty and failure messages below
                ' then return Nothing, as in the other fetches.
                Return CType(objResponse.Detail, IInvoiceRetList)
            ElseIf objResponse.StatusCode = 1 Then
                MessageBox.Show("There are no Invoices" & vbCr & "in the QuickBooks company file.", gs_AppName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return Nothing
            Else
                MessageBox.Show("Problem was encountered while getting" & vbCr & "Invoices from QuickBooks.", _
                                gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return Nothing
            End If

        Catch ex As Exception
            clsProcs.subExceptionHandler(ex, True)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' gets payments
    ''' </summary>
    Private Shared Function funGetPayments() As QBFC5Lib.IReceivePaymentRetList

        Dim objMsgRequest As IMsgSetRequest = QBVars.QB.SessionManager.CreateMsgSetRequest(QBVars.QB.Country, QBVars.QB.MajorVer, QBVars.QB.MinorVer)

        Dim objReceivePaymentQuery As IReceivePaymentQuery
        ' Received payments are queried without any filter, in the same way as the invoice and
        ' time fetches.
        objReceivePaymentQuery = objMsgRequest.AppendReceivePaymentQueryRq()

        Try
            Dim objResponse As IResponse

            Dim objMsgResponse As IMsgSetResponse = QBVars.QB.SessionManager.DoRequests(objMsgRequest)
            Dim objResponseList As IResponseList = objMsgResponse.ResponseList
            objResponse = objResponseList.GetAt(0)

            ' Status 0 returns the payment list. Status 1 and any other code display their
            ' messages and give Nothing.
            If objResponse.StatusCode = 0 Then
                Return CType(objResponse.Detail, IReceivePaymentRetList)
            ElseIf objResponse.StatusCode = 1 Then
                MessageBox.Show("There are no Payment records" & vbCr & "in the QuickBooks company file.", gs_AppName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return Nothing
            Else
                MessageBox.Show("Problem was encountered while getting" & vbCr & "Payment records from QuickBooks.", _
                                gs_AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return Nothing
            End If

        Catch ex As Exception
            ' A caught exception ends here with Nothing, the same result as the two status
            ' branches above.
            clsProcs.subExceptionHandler(ex, True)
            Return Nothing
        End Try

    End Function

End Class
