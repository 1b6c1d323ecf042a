' Stand-in for QuickBooks' QBFC 10 interop: the response objects, built from the company file's elements.
Namespace Interop.QBFC10

#Region "Members the transactions and their lines share"
    ''' <summary>The members every purchase order, sales order and invoice answers with.</summary>
    Public MustInherit Class QBTxnRet
        Inherits QBRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        ''' <summary>
        ''' Transactions here expose no TxnDate, TimeCreated, EditSequence or TxnNumber. QuickBooks
        ''' returns all of these on purchase orders, sales orders and invoices.
        ''' </summary>
        Public ReadOnly Property TxnID As IQBIDType = Id("TxnID")
        Public ReadOnly Property TimeModified As IQBDateTimeType = Time("TimeModified")
        Public ReadOnly Property RefNumber As IQBStringType = Str("RefNumber")
        Public ReadOnly Property ClassRef As IQBBaseRef = Ref("ClassRef")
        Public ReadOnly Property DueDate As IQBDateType = Day("DueDate")
        Public ReadOnly Property ShipAddress As IAddress = Addr("ShipAddress")
        Public ReadOnly Property ShipMethodRef As IQBBaseRef = Ref("ShipMethodRef")
        Public ReadOnly Property Memo As IQBStringType = Str("Memo")
        Public ReadOnly Property IsToBePrinted As IQBBoolType = Bool("IsToBePrinted")
        Public ReadOnly Property DataExtRetList As IDataExtRetList = DataExt()
    End Class

    ''' <summary>The members a sales order and an invoice share: the customer's side.</summary>
    Public MustInherit Class QBCustomerTxnRet
        Inherits QBTxnRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public ReadOnly Property CustomerRef As IQBBaseRef = Ref("CustomerRef")
        Public ReadOnly Property ShipDate As IQBDateType = Day("ShipDate")
        Public ReadOnly Property BillAddress As IAddress = Addr("BillAddress")
        Public ReadOnly Property PONumber As IQBStringType = Str("PONumber")
        Public ReadOnly Property CustomerMsgRef As IQBBaseRef = Ref("CustomerMsgRef")
    End Class

    ''' <summary>The members every line and group line answers with.</summary>
    Public MustInherit Class QBLineRet
        Inherits QBRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public ReadOnly Property TxnLineID As IQBIDType = Id("TxnLineID")
        Public ReadOnly Property Desc As IQBStringType = Str("Desc")
        Public ReadOnly Property Quantity As IQBQuanType = Quan("Quantity")
        Public ReadOnly Property UnitOfMeasure As IQBStringType = Str("UnitOfMeasure")
        Public ReadOnly Property OverrideUOMSetRef As IQBBaseRef = Ref("OverrideUOMSetRef")
        Public ReadOnly Property DataExtRetList As IDataExtRetList = DataExt()
    End Class

    ''' <summary>A plain line: an item and its amount.</summary>
    Public MustInherit Class QBItemLineRet
        Inherits QBLineRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public ReadOnly Property ItemRef As IQBBaseRef = Ref("ItemRef")
        ''' <summary>
        ''' Item lines here carry no rate. QuickBooks also returns a rate on purchase order, sales
        ''' order and invoice lines, so callers of this stub see only quantity and amount.
        ''' </summary>
        Public ReadOnly Property Amount As IQBAmountType = Amt("Amount")
    End Class

    ''' <summary>A group line: a group item and the total of its lines.</summary>
    Public MustInherit Class QBLineGroupRet
        Inherits QBLineRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public ReadOnly Property ItemGroupRef As IQBBaseRef = Ref("ItemGroupRef")
        Public ReadOnly Property TotalAmount As IQBAmountType = Amt("TotalAmount")
    End Class
#End Region

#Region "Purchase orders"
    Public Class IPurchaseOrderRetList
        Inherits QBList(Of IPurchaseOrderRet)
    End Class

    Public Class IPurchaseOrderRet
        Inherits QBTxnRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public ReadOnly Property VendorRef As IQBBaseRef = Ref("VendorRef")
        Public ReadOnly Property ExpectedDate As IQBDateType = Day("ExpectedDate")
        Public ReadOnly Property VendorAddress As IAddress = Addr("VendorAddress")
        Public ReadOnly Property VendorMsg As IQBStringType = Str("VendorMsg")
        Public ReadOnly Property IsManuallyClosed As IQBBoolType = Bool("IsManuallyClosed")
        Public ReadOnly Property ORPurchaseOrderLineRetList As IORPurchaseOrderLineRetList =
            Lst(Of IORPurchaseOrderLineRetList, IORPurchaseOrderLineRet)(Function(x) If(QBCompany.IsLine(x), New IORPurchaseOrderLineRet(x), Nothing))
    End Class

    Public Class IORPurchaseOrderLineRetList
        Inherits QBList(Of IORPurchaseOrderLineRet)
    End Class

    ''' <summary>Either a plain line or a group line; the other is Nothing.</summary>
    Public Class IORPurchaseOrderLineRet
        Friend Sub New(ByVal x As XElement)
            If QBCompany.IsGroup(x) Then PurchaseOrderLineGroupRet = New IPurchaseOrderLineGroupRet(x) Else PurchaseOrderLineRet = New IPurchaseOrderLineRet(x)
        End Sub
        Public ReadOnly Property PurchaseOrderLineRet As IPurchaseOrderLineRet
        Public ReadOnly Property PurchaseOrderLineGroupRet As IPurchaseOrderLineGroupRet
    End Class

    Public Class IPurchaseOrderLineRet
        Inherits QBItemLineRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public ReadOnly Property ReceivedQuantity As IQBQuanType = Quan("ReceivedQuantity")
        Public ReadOnly Property IsManuallyClosed As IQBBoolType = Bool("IsManuallyClosed")
    End Class

    Public Class IPurchaseOrderLineRetList
        Inherits QBList(Of IPurchaseOrderLineRet)
    End Class

    Public Class IPurchaseOrderLineGroupRet
        Inherits QBLineGroupRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public ReadOnly Property PurchaseOrderLineRetList As IPurchaseOrderLineRetList =
            Lst(Of IPurchaseOrderLineRetList, IPurchaseOrderLineRet)(Function(x) If(QBCompany.IsLine(x), New IPurchaseOrderLineRet(x), Nothing))
    End Class
#End Region

#Region "Sales orders"
    Public Class ISalesOrderRetList
        Inherits QBList(Of ISalesOrderRet)
    End Class

    Public Class ISalesOrderRet
        Inherits QBCustomerTxnRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public ReadOnly Property IsManuallyClosed As IQBBoolType = Bool("IsManuallyClosed")
        Public ReadOnly Property ItemSalesTaxRef As IQBBaseRef = Ref("ItemSalesTaxRef")
        Public ReadOnly Property CustomerSalesTaxCodeRef As IQBBaseRef = Ref("CustomerSalesTaxCodeRef")
        Public ReadOnly Property ORSalesOrderLineRetList As IORSalesOrderLineRetList =
            Lst(Of IORSalesOrderLineRetList, IORSalesOrderLineRet)(Function(x) If(QBCompany.IsLine(x), New IORSalesOrderLineRet(x), Nothing))
    End Class

    Public Class IORSalesOrderLineRetList
        Inherits QBList(Of IORSalesOrderLineRet)
    End Class

    Public Class IORSalesOrderLineRet
        Friend Sub New(ByVal x As XElement)
            If QBCompany.IsGroup(x) Then SalesOrderLineGroupRet = New ISalesOrderLineGroupRet(x) Else SalesOrderLineRet = New ISalesOrderLineRet(x)
        End Sub
        Public ReadOnly Property SalesOrderLineRet As ISalesOrderLineRet
        Public ReadOnly Property SalesOrderLineGroupRet As ISalesOrderLineGroupRet
    End Class

    Public Class ISalesOrderLineRet
        Inherits QBItemLineRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public ReadOnly Property Invoiced As IQBQuanType = Quan("Invoiced")
        Public ReadOnly Property IsManuallyClosed As IQBBoolType = Bool("IsManuallyClosed")
    End Class

    Public Class ISalesOrderLineRetList
        Inherits QBList(Of ISalesOrderLineRet)
    End Class

    Public Class ISalesOrderLineGroupRet
        Inherits QBLineGroupRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public ReadOnly Property SalesOrderLineRetList As ISalesOrderLineRetList =
            Lst(Of ISalesOrderLineRetList, ISalesOrderLineRet)(Function(x) If(QBCompany.IsLine(x), New ISalesOrderLineRet(x), Nothing))
    End Class
#End Region

#Region "Invoices"
    Public Class IInvoiceRetList
        Inherits QBList(Of IInvoiceRet)
    End Class

    Public Class IInvoiceRet
        Inherits QBCustomerTxnRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        ''' <summary>
        ''' Invoice answers here expose no Subtotal, SalesTaxTotal or BalanceRemaining, even though
        ''' the invoice add writes a Subtotal element. QuickBooks returns these on its InvoiceRet.
        ''' </summary>
        Public ReadOnly Property ORInvoiceLineRetList As IORInvoiceLineRetList =
            Lst(Of IORInvoiceLineRetList, IORInvoiceLineRet)(Function(x) If(QBCompany.IsLine(x), New IORInvoiceLineRet(x), Nothing))
    End Class

    Public Class IORInvoiceLineRetList
        Inherits QBList(Of IORInvoiceLineRet)
    End Class

    Public Class IORInvoiceLineRet
        Friend Sub New(ByVal x As XElement)
            If QBCompany.IsGroup(x) Then InvoiceLineGroupRet = New IInvoiceLineGroupRet(x) Else InvoiceLineRet = New IInvoiceLineRet(x)
        End Sub
        Public ReadOnly Property InvoiceLineRet As IInvoiceLineRet
        Public ReadOnly Property InvoiceLineGroupRet As IInvoiceLineGroupRet
    End Class

    Public Class IInvoiceLineRet
        Inherits QBItemLineRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
    End Class

    Public Class IInvoiceLineRetList
        Inherits QBList(Of IInvoiceLineRet)
    End Class

    Public Class IInvoiceLineGroupRet
        Inherits QBLineGroupRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public ReadOnly Property InvoiceLineRetList As IInvoiceLineRetList =
            Lst(Of IInvoiceLineRetList, IInvoiceLineRet)(Function(x) If(QBCompany.IsLine(x), New IInvoiceLineRet(x), Nothing))
    End Class
#End Region

#Region "Item receipts (the answer to their add)"
    Public Class IItemReceiptRet
        Inherits QBRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        ''' <summary>
        ''' Only the TxnID is exposed. QuickBooks' ItemReceiptRet also carries the vendor, date,
        ''' total and lines of the receipt.
        ''' </summary>
        Public ReadOnly Property TxnID As IQBIDType = Id("TxnID")
    End Class
#End Region

#Region "Lists: host, accounts, items, units of measure"
    ''' <summary>The answer to the host query: the company's country and the qbXML versions it takes.</summary>
    Public Class IHostRet
        Inherits QBRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        ''' <summary>
        ''' QuickBooks' host answer also gives the product name and its version numbers. This stub
        ''' exposes only the country and the supported qbXML versions.
        ''' </summary>
        Public ReadOnly Property Country As IQBStringType = Str("Country")
        Public ReadOnly Property SupportedQBXMLVersionList As IBSTRList = Versions()
        Private Function Versions() As IBSTRList
            Dim l As New IBSTRList
            For Each x As XElement In E.Elements("SupportedQBXMLVersion")
                l.Add(x.Value)
            Next
            Return l
        End Function
    End Class

    Public Class IAccountRetList
        Inherits QBList(Of IAccountRet)
    End Class

    Public Class IAccountRet
        Inherits QBRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        ''' <summary>
        ''' Accounts here expose no ListID, Name or AccountType, although the account query filters
        ''' on the AccountType element. QuickBooks returns all three.
        ''' </summary>
        Public ReadOnly Property FullName As IQBStringType = Str("FullName")
        Public ReadOnly Property AccountNumber As IQBStringType = Str("AccountNumber")
    End Class

    ''' <summary>The members every kind of item answers with.</summary>
    Public MustInherit Class QBItemRet
        Inherits QBRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        ''' <summary>
        ''' Items here expose no ListID or Name, which QuickBooks returns for every item kind.
        ''' Discount and sales tax items inherit UnitOfMeasureSetRef here, though QuickBooks'
        ''' versions of those items have no such member.
        ''' </summary>
        Public ReadOnly Property FullName As IQBStringType = Str("FullName")
        Public ReadOnly Property UnitOfMeasureSetRef As IQBBaseRef = Ref("UnitOfMeasureSetRef")
        Public ReadOnly Property DataExtRetList As IDataExtRetList = DataExt()
    End Class

    Public Class IItemServiceRet
        Inherits QBItemRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
    End Class
    Public Class IItemInventoryRet
        Inherits QBItemRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
    End Class
    Public Class IItemInventoryAssemblyRet
        Inherits QBItemRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
    End Class
    Public Class IItemNonInventoryRet
        Inherits QBItemRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
    End Class
    Public Class IItemOtherChargeRet
        Inherits QBItemRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
    End Class
    Public Class IItemGroupRet
        Inherits QBItemRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
    End Class
    Public Class IItemDiscountRet
        Inherits QBItemRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
    End Class
    Public Class IItemSalesTaxRet
        Inherits QBItemRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
    End Class

    Public Class IItemDiscountRetList
        Inherits QBList(Of IItemDiscountRet)
    End Class

    Public Class IORItemRetList
        Inherits QBList(Of IORItemRet)
    End Class

    ''' <summary>One item: the member named after its kind is set, the others are Nothing.</summary>
    Public Class IORItemRet
        Friend Sub New(ByVal x As XElement)
            ' This stub has no members for subtotal, payment, fixed asset or sales tax group
            ' items, which QuickBooks' item answer has. An element of any kind not named below
            ' leaves every member Nothing.
            Select Case x.Name.LocalName
                Case "ItemServiceRet" : ItemServiceRet = New IItemServiceRet(x)
                Case "ItemInventoryRet" : ItemInventoryRet = New IItemInventoryRet(x)
                Case "ItemInventoryAssemblyRet" : ItemInventoryAssemblyRet = New IItemInventoryAssemblyRet(x)
                Case "ItemNonInventoryRet" : ItemNonInventoryRet = New IItemNonInventoryRet(x)
                Case "ItemOtherChargeRet" : ItemOtherChargeRet = New IItemOtherChargeRet(x)
                Case "ItemGroupRet" : ItemGroupRet = New IItemGroupRet(x)
                Case "ItemDiscountRet" : ItemDiscountRet = New IItemDiscountRet(x)
                Case "ItemSalesTaxRet" : ItemSalesTaxRet = New IItemSalesTaxRet(x)
            End Select
        End Sub
        Public ReadOnly Property ItemServiceRet As IItemServiceRet
        Public ReadOnly Property ItemInventoryRet As IItemInventoryRet
        Public ReadOnly Property ItemInventoryAssemblyRet As IItemInventoryAssemblyRet
        Public ReadOnly Property ItemNonInventoryRet As IItemNonInventoryRet
        Public ReadOnly Property ItemOtherChargeRet As IItemOtherChargeRet
        Public ReadOnly Property ItemGroupRet As IItemGroupRet
        Public ReadOnly Property ItemDiscountRet As IItemDiscountRet
        Public ReadOnly Property ItemSalesTaxRet As IItemSalesTaxRet
    End Class

    Public Class IUnitOfMeasureSetRetList
        Inherits QBList(Of IUnitOfMeasureSetRet)
    End Class

    Public Class IUnitOfMeasureSetRet
        Inherits QBRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public ReadOnly Property Name As IQBStringType = Str("Name")
        Public ReadOnly Property BaseUnit As IBaseUnit = If(E.Element("BaseUnit") Is Nothing, Nothing, New IBaseUnit(E.Element("BaseUnit")))
        Public ReadOnly Property RelatedUnitList As IRelatedUnitList =
            Lst(Of IRelatedUnitList, IRelatedUnit)(Function(x) If(x.Name.LocalName = "RelatedUnit", New IRelatedUnit(x), Nothing))
    End Class

    Public Class IBaseUnit
        Inherits QBRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public ReadOnly Property Name As IQBStringType = Str("Name")
        Public ReadOnly Property Abbreviation As IQBStringType = Str("Abbreviation")
    End Class

    Public Class IRelatedUnitList
        Inherits QBList(Of IRelatedUnit)
    End Class

    ''' <summary>A unit of the set: ConversionRatio base units make one of it.</summary>
    Public Class IRelatedUnit
        Inherits QBRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public ReadOnly Property Name As IQBStringType = Str("Name")
        Public ReadOnly Property Abbreviation As IQBStringType = Str("Abbreviation")
        Public ReadOnly Property ConversionRatio As IQBFloatType = Val(Of IQBFloatType)("ConversionRatio")
    End Class
#End Region
End Namespace
