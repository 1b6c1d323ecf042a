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
    ''' <summary>
    ''' A purchase order, sales order or invoice query. A TxnID list answers in its order and gives
    ''' status 500 naming the first TxnID that is not in the file; otherwise the ref-number list,
    ''' the modified-date range and the ref-number range select. Lines come only with
    ''' IncludeLineItems, custom fields only for the owners in OwnerIDList.
    ''' </summary>
    Public MustInherit Class QBTxnQuery
        Inherits QBRequest
        Public ReadOnly Property IncludeRetElementList As New IBSTRList
        Public ReadOnly Property OwnerIDList As New IBSTRList
        Public ReadOnly Property IncludeLineItems As New IQBBoolType
        Friend MustOverride ReadOnly Property Query As QBORTxnQuery
        Friend MustOverride ReadOnly Property Kind As String
        Friend MustOverride Function MakeList(ByVal found As IEnumerable(Of XElement)) As Object

        Friend Overrides Function Run(ByVal c As QBCompany) As IResponse
            Dim q As QBORTxnQuery = Query
            Dim found As New List(Of XElement)
            If q.TxnIDList.Count > 0 Then
                For Each id As String In q.TxnIDList.Items
                    Dim x As XElement = c.FindTxn(Kind, id)
                    If x Is Nothing Then Return IResponse.NotFound(id)
                    found.Add(x)
                Next
            Else
                For Each x As XElement In c.Root.Elements(Kind)
                    If q.RefNumberList.Count > 0 AndAlso Not q.RefNumberList.Items.Any(Function(s) String.Equals(s, QBXml.Text(x, "RefNumber"), StringComparison.OrdinalIgnoreCase)) Then Continue For
                    If Not q.Filter.ORDateRangeFilter.ModifiedDateRangeFilter.Accepts(x) Then Continue For
                    If Not q.Filter.ORRefNumberFilter.RefNumberRangeFilter.Accepts(x) Then Continue For
                    found.Add(x)
                Next
            End If
            If found.Count = 0 Then Return IResponse.NoRecords()
            Dim lines As Boolean = IncludeLineItems.IsSet() AndAlso IncludeLineItems.GetValue()
            Return IResponse.Ok(MakeList(found.Select(Function(x) c.Shape(x, IncludeRetElementList, OwnerIDList, lines))))
        End Function
    End Class

    Public Class IPurchaseOrderQuery
        Inherits QBTxnQuery
        Public ReadOnly Property ORTxnQuery As New IORTxnQuery
        Friend Overrides ReadOnly Property Query As QBORTxnQuery
            Get
                Return ORTxnQuery
            End Get
        End Property
        Friend Overrides ReadOnly Property Kind As String
            Get
                Return "PurchaseOrderRet"
            End Get
        End Property
        Friend Overrides Function MakeList(ByVal found As IEnumerable(Of XElement)) As Object
            Dim l As New IPurchaseOrderRetList
            l.Items.AddRange(found.Select(Function(x) New IPurchaseOrderRet(x)))
            Return l
        End Function
    End Class

    Public Class ISalesOrderQuery
        Inherits QBTxnQuery
        Public ReadOnly Property ORTxnNoAccountQuery As New IORTxnNoAccountQuery
        Friend Overrides ReadOnly Property Query As QBORTxnQuery
            Get
                Return ORTxnNoAccountQuery
            End Get
        End Property
        Friend Overrides ReadOnly Property Kind As String
            Get
                Return "SalesOrderRet"
            End Get
        End Property
        Friend Overrides Function MakeList(ByVal found As IEnumerable(Of XElement)) As Object
            Dim l As New ISalesOrderRetList
            l.Items.AddRange(found.Select(Function(x) New ISalesOrderRet(x)))
            Return l
        End Function
    End Class

    Public Class IInvoiceQuery
        Inherits QBTxnQuery
        Public ReadOnly Property ORInvoiceQuery As New IORInvoiceQuery
        Friend Overrides ReadOnly Property Query As QBORTxnQuery
            Get
                Return ORInvoiceQuery
            End Get
        End Property
        Friend Overrides ReadOnly Property Kind As String
            Get
                Return "InvoiceRet"
            End Get
        End Property
        Friend Overrides Function MakeList(ByVal found As IEnumerable(Of XElement)) As Object
            Dim l As New IInvoiceRetList
            l.Items.AddRange(found.Select(Function(x) New IInvoiceRet(x)))
            Return l
        End Function
    End Class
#End Region

#Region "Host and list queries"
    ''' <summary>Answers with the company file's HostRet (country, supported qbXML versions).</summary>
    Public Class IHostQuery
        Inherits QBRequest
        Friend Overrides Function Run(ByVal c As QBCompany) As IResponse
            Dim h As XElement = c.Root.Element("HostRet")
            If h Is Nothing Then Return IResponse.Failed(3250, "The company file has no HostRet.")
            Return IResponse.Ok(New IHostRet(New XElement(h)))
        End Function
    End Class

    ''' <summary>A list query: the active entries of the given kinds.</summary>
    Public MustInherit Class QBListQuery
        Inherits QBRequest
        Public ReadOnly Property IncludeRetElementList As New IBSTRList
        Public ReadOnly Property OwnerIDList As New IBSTRList
        Friend MustOverride ReadOnly Property Kinds As String()
        Friend MustOverride Function MakeList(ByVal found As IEnumerable(Of XElement)) As Object
        Friend Overridable Function Accepts(ByVal x As XElement) As Boolean
            Return True
        End Function
        Friend Overrides Function Run(ByVal c As QBCompany) As IResponse
            Dim found As List(Of XElement) = c.Root.Elements().Where(Function(x) Kinds.Contains(x.Name.LocalName) AndAlso QBXml.Text(x, "IsActive") <> "false" AndAlso Accepts(x)).ToList()
            If found.Count = 0 Then Return IResponse.NoRecords()
            Return IResponse.Ok(MakeList(found.Select(Function(x) c.Shape(x, IncludeRetElementList, OwnerIDList, True))))
        End Function
    End Class

    ''' <summary>Items of every kind; each answer's member named after the item's kind is set.</summary>
    Public Class IItemQuery
        Inherits QBListQuery
        Friend Overrides ReadOnly Property Kinds As String()
            Get
                Return QBCompany.ItemKinds
            End Get
        End Property
        Friend Overrides Function MakeList(ByVal found As IEnumerable(Of XElement)) As Object
            Dim l As New IORItemRetList
            l.Items.AddRange(found.Select(Function(x) New IORItemRet(x)))
            Return l
        End Function
    End Class

    Public Class IItemDiscountQuery
        Inherits QBListQuery
        Friend Overrides ReadOnly Property Kinds As String()
            Get
                Return {"ItemDiscountRet"}
            End Get
        End Property
        Friend Overrides Function MakeList(ByVal found As IEnumerable(Of XElement)) As Object
            Dim l As New IItemDiscountRetList
            l.Items.AddRange(found.Select(Function(x) New IItemDiscountRet(x)))
            Return l
        End Function
    End Class

    Public Class IUnitOfMeasureSetQuery
        Inherits QBListQuery
        Friend Overrides ReadOnly Property Kinds As String()
            Get
                Return {"UnitOfMeasureSetRet"}
            End Get
        End Property
        Friend Overrides Function MakeList(ByVal found As IEnumerable(Of XElement)) As Object
            Dim l As New IUnitOfMeasureSetRetList
            l.Items.AddRange(found.Select(Function(x) New IUnitOfMeasureSetRet(x)))
            Return l
        End Function
    End Class

    ''' <summary>Accounts, of the types in AccountTypeList when it has any.</summary>
    Public Class IAccountQuery
        Inherits QBListQuery
        Public ReadOnly Property ORAccountListQuery As New IORAccountListQuery
        Friend Overrides ReadOnly Property Kinds As String()
            Get
                Return {"AccountRet"}
            End Get
        End Property
        Friend Overrides Function Accepts(ByVal x As XElement) As Boolean
            Dim types As IENAccountTypeList = ORAccountListQuery.AccountListFilter.AccountTypeList
            Return types.Count = 0 OrElse types.Items.Any(Function(t) "at" & QBXml.Text(x, "AccountType") = t.ToString())
        End Function
        Friend Overrides Function MakeList(ByVal found As IEnumerable(Of XElement)) As Object
            Dim l As New IAccountRetList
            l.Items.AddRange(found.Select(Function(x) New IAccountRet(x)))
            Return l
        End Function
    End Class
#End Region
End Namespace
