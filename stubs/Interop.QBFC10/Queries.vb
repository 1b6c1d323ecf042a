' Stand-in for QuickBooks' QBFC 10 interop: the query requests, answered from the company file.
Namespace Interop.QBFC10

#Region "Filters"
    Public Class IModifiedDateRangeFilter
        Public ReadOnly Property FromModifiedDate As New IQBDateTimeType
        Public ReadOnly Property ToModifiedDate As New IQBDateTimeType
        ''' <summary>Both ends are inclusive; a date given as date only compares whole days.</summary>
        Friend Function Accepts(ByVal x As XElement) As Boolean
            Dim s As String = If(QBXml.Text(x, "TimeModified"), QBXml.Text(x, "TxnDate"))
            If s Is Nothing Then Return Not FromModifiedDate.IsSet() AndAlso Not ToModifiedDate.IsSet()
            Dim t As Date = Date.Parse(s, CultureInfo.InvariantCulture)
            If FromModifiedDate.IsSet() Then
                If If(FromModifiedDate.DateOnly, t.Date < FromModifiedDate.GetValue().Date, t < FromModifiedDate.GetValue()) Then Return False
            End If
            If ToModifiedDate.IsSet() Then
                If If(ToModifiedDate.DateOnly, t.Date > ToModifiedDate.GetValue().Date, t > ToModifiedDate.GetValue()) Then Return False
            End If
            Return True
        End Function
    End Class
    Public Class IORDateRangeFilter
        Public ReadOnly Property ModifiedDateRangeFilter As New IModifiedDateRangeFilter
    End Class

    Public Class IRefNumberRangeFilter
        Public ReadOnly Property FromRefNumber As New IQBStringType
        Public ReadOnly Property ToRefNumber As New IQBStringType
        ''' <summary>Inclusive; numbers compare as numbers when both sides are numbers, else as text.</summary>
        Friend Function Accepts(ByVal x As XElement) As Boolean
            If Not FromRefNumber.IsSet() AndAlso Not ToRefNumber.IsSet() Then Return True
            Dim r As String = QBXml.Text(x, "RefNumber")
            If r Is Nothing Then Return False
            If FromRefNumber.IsSet() AndAlso Compare(r, FromRefNumber.GetValue()) < 0 Then Return False
            If ToRefNumber.IsSet() AndAlso Compare(r, ToRefNumber.GetValue()) > 0 Then Return False
            Return True
        End Function
        Private Shared Function Compare(ByVal a As String, ByVal b As String) As Integer
            Dim x, y As Decimal
            If Decimal.TryParse(a, NumberStyles.Number, CultureInfo.InvariantCulture, x) AndAlso Decimal.TryParse(b, NumberStyles.Number, CultureInfo.InvariantCulture, y) Then Return x.CompareTo(y)
            Return String.Compare(a, b, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class
    Public Class IORRefNumberFilter
        Public ReadOnly Property RefNumberRangeFilter As New IRefNumberRangeFilter
    End Class

    ''' <summary>The filter of a transaction query (modified dates and ref-number range).</summary>
    Public MustInherit Class QBTxnFilter
        Public ReadOnly Property ORDateRangeFilter As New IORDateRangeFilter
        Public ReadOnly Property ORRefNumberFilter As New IORRefNumberFilter
    End Class
    Public Class ITxnFilter
        Inherits QBTxnFilter
    End Class
    Public Class ITxnFilterNoAccount
        Inherits QBTxnFilter
    End Class
    Public Class IInvoiceFilter
        Inherits QBTxnFilter
    End Class

    ''' <summary>A transaction query's choice: a TxnID list, a ref-number list, or the filter.</summary>
    Public MustInherit Class QBORTxnQuery
        Public ReadOnly Property TxnIDList As New IBSTRList
        Public ReadOnly Property RefNumberList As New IBSTRList
        Friend MustOverride ReadOnly Property Filter As QBTxnFilter
    End Class
    Public Class IORTxnQuery
        Inherits QBORTxnQuery
        Public ReadOnly Property TxnFilter As New ITxnFilter
        Friend Overrides ReadOnly Property Filter As QBTxnFilter
            Get
                Return TxnFilter
            End Get
        End Property
    End Class
    Public Class IORTxnNoAccountQuery
        Inherits QBORTxnQuery
        Public ReadOnly Property TxnFilterNoAccount As New ITxnFilterNoAccount
        Friend Overrides ReadOnly Property Filter As QBTxnFilter
            Get
                Return TxnFilterNoAccount
            End Get
        End Property
    End Class
    Public Class IORInvoiceQuery
        Inherits QBORTxnQuery
        Public ReadOnly Property InvoiceFilter As New IInvoiceFilter
        Friend Overrides ReadOnly Property Filter As QBTxnFilter
            Get
                Return InvoiceFilter
            End Get
        End Property
    End Class

    Public Class IAccountListFilter
        Public ReadOnly Property AccountTypeList As New IENAccountTypeList
    End Class
    Public Class IORAccountListQuery
        Public ReadOnly Property AccountListFilter As New IAccountListFilter
    End Class
#End Region

#Region "Transaction queries"
    ''' <summary>A query that answers with a list L of the entries found, each made an R and shaped as the request asks.</summary>
    Public MustInherit Class QBQuery(Of L As {QBList(Of R), New}, R)
        Inherits QBRequest
        Public ReadOnly Property IncludeRetElementList As New IBSTRList
        Public ReadOnly Property OwnerIDList As New IBSTRList
        Private ReadOnly m_make As Func(Of XElement, R)
        Friend Sub New(ByVal make As Func(Of XElement, R))
            m_make = make
        End Sub
        Friend Function Answer(ByVal c As QBCompany, ByVal found As List(Of XElement), ByVal withLines As Boolean) As IResponse
            If found.Count = 0 Then Return IResponse.NoRecords()
            Dim list As New L
            list.Items.AddRange(found.Select(Function(x) m_make(c.Shape(x, IncludeRetElementList, OwnerIDList, withLines))))
            Return IResponse.Ok(list)
        End Function
    End Class

    ''' <summary>
    ''' A purchase order, sales order or invoice query of the company file's elements named kind.
    ''' A TxnID list answers in its order and gives status 500 naming the first TxnID that is not
    ''' in the file; otherwise the ref-number list, the modified-date range and the ref-number range
    ''' select. Lines come only with IncludeLineItems, custom fields only for the owners in OwnerIDList.
    ''' </summary>
    Public MustInherit Class QBTxnQuery(Of Q As {QBORTxnQuery, New}, L As {QBList(Of R), New}, R)
        Inherits QBQuery(Of L, R)
        Public ReadOnly Property IncludeLineItems As New IQBBoolType
        Friend ReadOnly Query As New Q
        Private ReadOnly m_kind As String
        Friend Sub New(ByVal kind As String, ByVal make As Func(Of XElement, R))
            MyBase.New(make)
            m_kind = kind
        End Sub

        Friend Overrides Function Run(ByVal c As QBCompany) As IResponse
            Dim o As QBORTxnQuery = Query
            Dim found As New List(Of XElement)
            If o.TxnIDList.Count > 0 Then
                For Each id As String In o.TxnIDList.Items
                    Dim x As XElement = c.FindTxn(m_kind, id)
                    If x Is Nothing Then Return IResponse.NotFound(id)
                    found.Add(x)
                Next
            Else
                For Each x As XElement In c.Root.Elements(m_kind)
                    If o.RefNumberList.Count > 0 AndAlso Not o.RefNumberList.Items.Any(Function(s) String.Equals(s, QBXml.Text(x, "RefNumber"), StringComparison.OrdinalIgnoreCase)) Then Continue For
                    If Not o.Filter.ORDateRangeFilter.ModifiedDateRangeFilter.Accepts(x) Then Continue For
                    If Not o.Filter.ORRefNumberFilter.RefNumberRangeFilter.Accepts(x) Then Continue For
                    found.Add(x)
                Next
            End If
            Return Answer(c, found, IncludeLineItems.IsSet() AndAlso IncludeLineItems.GetValue())
        End Function
    End Class

    Public Class IPurchaseOrderQuery
        Inherits QBTxnQuery(Of IORTxnQuery, IPurchaseOrderRetList, IPurchaseOrderRet)
        Public ReadOnly Property ORTxnQuery As IORTxnQuery = Query
        Public Sub New()
            MyBase.New("PurchaseOrderRet", Function(x) New IPurchaseOrderRet(x))
        End Sub
    End Class

    Public Class ISalesOrderQuery
        Inherits QBTxnQuery(Of IORTxnNoAccountQuery, ISalesOrderRetList, ISalesOrderRet)
        Public ReadOnly Property ORTxnNoAccountQuery As IORTxnNoAccountQuery = Query
        Public Sub New()
            MyBase.New("SalesOrderRet", Function(x) New ISalesOrderRet(x))
        End Sub
    End Class

    Public Class IInvoiceQuery
        Inherits QBTxnQuery(Of IORInvoiceQuery, IInvoiceRetList, IInvoiceRet)
        Public ReadOnly Property ORInvoiceQuery As IORInvoiceQuery = Query
        Public Sub New()
            MyBase.New("InvoiceRet", Function(x) New IInvoiceRet(x))
        End Sub
    End Class
#End Region

#Region "Host and list queries"
    ''' <summary>Answers with the company file's HostRet (country, supported qbXML versions).</summary>
    Public Class IHostQuery
        Inherits QBRequest
        Friend Overrides Function Run(ByVal c As QBCompany) As IResponse
            Dim h As XElement = c.Root.Element("HostRet")
            ' This stub fails when the company file has no HostRet element. QuickBooks itself
            ' answers a host query with the details of the running product.
            If h Is Nothing Then Return IResponse.Failed(3250, "The company file has no HostRet.")
            Return IResponse.Ok(New IHostRet(New XElement(h)))
        End Function
    End Class

    ''' <summary>A list query: the active entries of the given kinds.</summary>
    Public MustInherit Class QBListQuery(Of L As {QBList(Of R), New}, R)
        Inherits QBQuery(Of L, R)
        Private ReadOnly m_kinds As String()
        Friend Sub New(ByVal make As Func(Of XElement, R), ByVal ParamArray kinds As String())
            MyBase.New(make)
            m_kinds = kinds
        End Sub
        Friend Overridable Function Accepts(ByVal x As XElement) As Boolean
            Return True
        End Function
        Friend Overrides Function Run(ByVal c As QBCompany) As IResponse
            ' Inactive entries are never returned, because this stub has no ActiveStatus setting.
            ' In QuickBooks that setting defaults to active only but can also ask for inactive
            ' entries or all of them.
            Return Answer(c, c.Root.Elements().Where(Function(x) m_kinds.Contains(x.Name.LocalName) AndAlso QBXml.Text(x, "IsActive") <> "false" AndAlso Accepts(x)).ToList(), True)
        End Function
    End Class

    ''' <summary>Items of every kind; each answer's member named after the item's kind is set.</summary>
    Public Class IItemQuery
        Inherits QBListQuery(Of IORItemRetList, IORItemRet)
        Public Sub New()
            MyBase.New(Function(x) New IORItemRet(x), QBCompany.ItemKinds)
        End Sub
    End Class

    Public Class IItemDiscountQuery
        Inherits QBListQuery(Of IItemDiscountRetList, IItemDiscountRet)
        Public Sub New()
            MyBase.New(Function(x) New IItemDiscountRet(x), "ItemDiscountRet")
        End Sub
    End Class

    Public Class IUnitOfMeasureSetQuery
        Inherits QBListQuery(Of IUnitOfMeasureSetRetList, IUnitOfMeasureSetRet)
        Public Sub New()
            MyBase.New(Function(x) New IUnitOfMeasureSetRet(x), "UnitOfMeasureSetRet")
        End Sub
    End Class

    ''' <summary>Accounts, of the types in AccountTypeList when it has any.</summary>
    Public Class IAccountQuery
        Inherits QBListQuery(Of IAccountRetList, IAccountRet)
        Public ReadOnly Property ORAccountListQuery As New IORAccountListQuery
        Public Sub New()
            MyBase.New(Function(x) New IAccountRet(x), "AccountRet")
        End Sub
        Friend Overrides Function Accepts(ByVal x As XElement) As Boolean
            Dim types As IENAccountTypeList = ORAccountListQuery.AccountListFilter.AccountTypeList
            Return types.Count = 0 OrElse types.Items.Any(Function(t) "at" & QBXml.Text(x, "AccountType") = t.ToString())
        End Function
    End Class
#End Region
End Namespace
