' Stand-in for the QuickBooks SDK (QBFC5Lib), with QuickBooks itself behind it: a COM library for
' Windows and a host program, neither of which can be had here. The session opens a company file
' that is a plain XML file of records: under its root one element a record, named as the SDK names
' its kind (Employee, Customer, Vendor, ItemService, ItemOtherCharge, TimeTracking, Invoice,
' ReceivePayment), with each value as an attribute of the SDK's name and each reference
' (CustomerRef, EntityRef, ItemServiceRef) as a child element. Each query is answered from it.
Imports System.Globalization
Imports System.Xml

Public Enum ENOpenMode
    omDontCare
End Enum

Public Enum ENActiveStatus
    asActiveOnly
    asAll
End Enum

''' <summary>
''' The session with QuickBooks: it opens the company file and answers the requests sent to it.
''' </summary>
Public Class QBSessionManager
    Private Company As XDocument

    Public Sub OpenConnection(ByVal appID As String, ByVal appName As String)
    End Sub

    Public Sub BeginSession(ByVal qbFile As String, ByVal openMode As ENOpenMode)
        Company = XDocument.Load(qbFile)
    End Sub

    Public Sub EndSession()
        Company = Nothing
    End Sub

    Public Sub CloseConnection()
    End Sub

    Public Function CreateMsgSetRequest(ByVal country As String, ByVal majorVersion As Short, ByVal minorVersion As Short) As IMsgSetRequest
        Return New IMsgSetRequest
    End Function

    ''' <summary>
    ''' Answers each query with the records of its kind that pass its filter: status 0 with the
    ''' records, or 1 with no detail when none match.
    ''' </summary>
    Public Function DoRequests(ByVal request As IMsgSetRequest) As IMsgSetResponse
        Dim response As New IMsgSetResponse
        For Each query As QBQuery In request.Queries
            Dim records = Company.Root.Elements(query.Kind).Where(AddressOf query.Includes).ToList()
            If records.Count = 0 Then
                response.ResponseList.Add(New IResponse(1, Nothing))
            Else
                records.ForEach(AddressOf query.List.Add)
                response.ResponseList.Add(New IResponse(0, query.List))
            End If
        Next
        Return response
    End Function
End Class

Public Class IMsgSetRequest
    Friend ReadOnly Queries As New List(Of QBQuery)

    Private Function Add(Of T As QBQuery)(ByVal query As T, ByVal kind As String, ByVal list As QBRetList) As T
        query.Kind = kind
        query.List = list
        Queries.Add(query)
        Return query
    End Function

    Public Function AppendEmployeeQueryRq() As IEmployeeQuery
        Return Add(New IEmployeeQuery, "Employee", New IEmployeeRetList)
    End Function

    Public Function AppendCustomerQueryRq() As ICustomerQuery
        Return Add(New ICustomerQuery, "Customer", New ICustomerRetList)
    End Function

    Public Function AppendVendorQueryRq() As IVendorQuery
        Return Add(New IVendorQuery, "Vendor", New IVendorRetList)
    End Function

    Public Function AppendItemServiceQueryRq() As IItemServiceQuery
        Return Add(New IItemServiceQuery, "ItemService", New IItemServiceRetList)
    End Function

    Public Function AppendItemOtherChargeQueryRq() As IItemOtherChargeQuery
        Return Add(New IItemOtherChargeQuery, "ItemOtherCharge", New IItemOtherChargeRetList)
    End Function

    Public Function AppendTimeTrackingQueryRq() As ITimeTrackingQuery
        Return Add(New ITimeTrackingQuery, "TimeTracking", New ITimeTrackingRetList)
    End Function

    Public Function AppendInvoiceQueryRq() As IInvoiceQuery
        Return Add(New IInvoiceQuery, "Invoice", New IInvoiceRetList)
    End Function

    Public Function AppendReceivePaymentQueryRq() As IReceivePaymentQuery
        Return Add(New IReceivePaymentQuery, "ReceivePayment", New IReceivePaymentRetList)
    End Function
End Class

''' <summary>
''' One query of a request. A list query has an active-status filter, and with none set it returns
''' active records only; a transaction query has no filter and returns every record of its kind.
''' </summary>
Public Class QBQuery
    Friend Kind As String
    Friend List As QBRetList
    Friend Filter As QBListFilter

    Protected Function NewFilter() As QBListFilter
        Filter = New QBListFilter
        Return Filter
    End Function

    Friend Function Includes(ByVal record As XElement) As Boolean
        Return Filter Is Nothing OrElse Filter.Status = ENActiveStatus.asAll OrElse
            record.Attribute("IsActive") Is Nothing OrElse XmlConvert.ToBoolean(record.Attribute("IsActive").Value)
    End Function
End Class

''' <summary>
''' A list query's filter. Each step of the path by which a query reaches its active status
''' (ORListQuery.ListFilter.ActiveStatus, ORCustomerListQuery.CustomerListFilter.ActiveStatus,
''' ORVendorListQuery.VendorListFilter.ActiveStatus) is this one object.
''' </summary>
Public Class QBListFilter
    Public ReadOnly ListFilter As QBListFilter = Me
    Public ReadOnly CustomerListFilter As QBListFilter = Me
    Public ReadOnly VendorListFilter As QBListFilter = Me
    Public ReadOnly ActiveStatus As QBListFilter = Me
    Friend Status As ENActiveStatus = ENActiveStatus.asActiveOnly

    Public Sub SetValue(ByVal value As ENActiveStatus)
        Status = value
    End Sub
End Class

Public Class IEmployeeQuery
    Inherits QBQuery
    Public ReadOnly ORListQuery As QBListFilter = NewFilter()
End Class

Public Class ICustomerQuery
    Inherits QBQuery
    Public ReadOnly ORCustomerListQuery As QBListFilter = NewFilter()
End Class

Public Class IVendorQuery
    Inherits QBQuery
    Public ReadOnly ORVendorListQuery As QBListFilter = NewFilter()
End Class

Public Class IItemServiceQuery
    Inherits QBQuery
    Public ReadOnly ORListQuery As QBListFilter = NewFilter()
End Class

Public Class IItemOtherChargeQuery
    Inherits QBQuery
    Public ReadOnly ORListQuery As QBListFilter = NewFilter()
End Class

Public Class ITimeTrackingQuery
    Inherits QBQuery
End Class

Public Class IInvoiceQuery
    Inherits QBQuery
End Class

Public Class IReceivePaymentQuery
    Inherits QBQuery
End Class

Public Class IMsgSetResponse
    Public ReadOnly ResponseList As New IResponseList
End Class

Public Class IResponseList
    Private ReadOnly Items As New List(Of IResponse)

    Friend Sub Add(ByVal response As IResponse)
        Items.Add(response)
    End Sub

    Public Function GetAt(ByVal index As Integer) As IResponse
        Return Items(index)
    End Function
End Class

Public Class IResponse
    Public ReadOnly StatusCode As Integer
    Public ReadOnly Detail As Object

    Friend Sub New(ByVal statusCode As Integer, ByVal detail As Object)
        Me.StatusCode = statusCode
        Me.Detail = detail
    End Sub
End Class

Public MustInherit Class QBRetList
    Friend MustOverride Sub Add(ByVal record As XElement)
End Class

Public Class QBRetList(Of T As {QBRecord, New})
    Inherits QBRetList
    Private ReadOnly Items As New List(Of T)

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Public Function GetAt(ByVal index As Integer) As T
        Return Items(index)
    End Function

    Friend Overrides Sub Add(ByVal record As XElement)
        Dim ret As New T
        ret.Load(record)
        Items.Add(ret)
    End Sub
End Class

''' <summary>
''' A record of the company file. Each public field is filled from the attribute of its name (a
''' value) or the child element of its name (a reference); one that the record lacks stays Nothing,
''' as the SDK leaves a value that is not there.
''' </summary>
Public MustInherit Class QBRecord
    Friend Sub Load(ByVal record As XElement)
        For Each field In Me.GetType().GetFields()
            If GetType(QBRecord).IsAssignableFrom(field.FieldType) Then
                If record.Element(field.Name) IsNot Nothing Then
                    Dim reference = DirectCast(Activator.CreateInstance(field.FieldType), QBRecord)
                    reference.Load(record.Element(field.Name))
                    field.SetValue(Me, reference)
                End If
            ElseIf record.Attribute(field.Name) IsNot Nothing Then
                field.SetValue(Me, Activator.CreateInstance(field.FieldType, record.Attribute(field.Name).Value))
            End If
        Next
    End Sub
End Class

''' <summary>
''' A value as the file writes it: text, an XML date, true or false, or a number with a point.
''' </summary>
Public Class QBValue(Of T)
    Private ReadOnly Value As T

    Public Sub New(ByVal text As String)
        Value = DirectCast(Convert.ChangeType(text, GetType(T), CultureInfo.InvariantCulture), T)
    End Sub

    Public Function GetValue() As T
        Return Value
    End Function
End Class

''' <summary>
''' A length of time as the SDK writes it, for example PT2H45M0S.
''' </summary>
Public Class QBDuration
    Private ReadOnly Value As TimeSpan

    Public Sub New(ByVal text As String)
        Value = XmlConvert.ToTimeSpan(text)
    End Sub

    Public Sub GetValue(ByRef hours As Short, ByRef minutes As Short, ByRef seconds As Short, ByRef isNegative As Boolean)
        hours = CShort(Math.Floor(Value.Duration().TotalHours))
        minutes = CShort(Value.Duration().Minutes)
        seconds = CShort(Value.Duration().Seconds)
        isNegative = Value < TimeSpan.Zero
    End Sub
End Class

Public Class QBRef
    Inherits QBRecord
    Public ListID, FullName As QBValue(Of String)
End Class

Public Class IEmployeeRet
    Inherits QBRecord
    Public ListID, FirstName, MiddleName, LastName As QBValue(Of String)
    Public IsActive As QBValue(Of Boolean)
End Class

Public Class ICustomerRet
    Inherits QBRecord
    Public ListID, Name, FullName, CompanyName, FirstName, MiddleName, LastName As QBValue(Of String)
    Public Sublevel As QBValue(Of Integer)
    Public IsActive As QBValue(Of Boolean)
End Class

Public Class IVendorRet
    Inherits QBRecord
    Public ListID, Name, FirstName, MiddleName, LastName As QBValue(Of String)
End Class

Public Class IItemServiceRet
    Inherits QBRecord
    Public ListID, Name As QBValue(Of String)
    Public IsActive As QBValue(Of Boolean)
End Class

Public Class IItemOtherChargeRet
    Inherits QBRecord
    Public ListID, Name As QBValue(Of String)
End Class

Public Class ITimeTrackingRet
    Inherits QBRecord
    Public TxnID As QBValue(Of String)
    Public TxnDate As QBValue(Of Date)
    Public Duration As QBDuration
    Public EntityRef, ItemServiceRef, CustomerRef As QBRef
End Class

Public Class IInvoiceRet
    Inherits QBRecord
    Public TxnID, RefNumber As QBValue(Of String)
    Public TxnDate As QBValue(Of Date)
    Public Subtotal, AppliedAmount, BalanceRemaining As QBValue(Of Double)
    Public CustomerRef As QBRef
End Class

Public Class IReceivePaymentRet
    Inherits QBRecord
    Public TxnID As QBValue(Of String)
    Public TxnDate As QBValue(Of Date)
    Public TotalAmount As QBValue(Of Double)
    Public CustomerRef As QBRef
End Class

Public Class IEmployeeRetList
    Inherits QBRetList(Of IEmployeeRet)
End Class

Public Class ICustomerRetList
    Inherits QBRetList(Of ICustomerRet)
End Class

Public Class IVendorRetList
    Inherits QBRetList(Of IVendorRet)
End Class

Public Class IItemServiceRetList
    Inherits QBRetList(Of IItemServiceRet)
End Class

Public Class IItemOtherChargeRetList
    Inherits QBRetList(Of IItemOtherChargeRet)
End Class

Public Class ITimeTrackingRetList
    Inherits QBRetList(Of ITimeTrackingRet)
End Class

Public Class IInvoiceRetList
    Inherits QBRetList(Of IInvoiceRet)
End Class

Public Class IReceivePaymentRetList
    Inherits QBRetList(Of IReceivePaymentRet)
End Class
