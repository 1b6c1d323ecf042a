' Stand-in for QuickBooks' QBFC 10 interop: the adds (item receipts, invoices, to-dos) written into the company file, and the display request.
Namespace Interop.QBFC10

    Public Class ILinkToTxn
        Public ReadOnly Property TxnID As New IQBIDType
        Public ReadOnly Property TxnLineID As New IQBIDType
    End Class

    ''' <summary>A line of an add: linked to an order line, or naming its item, or only a description.</summary>
    Public MustInherit Class QBLineAdd
        Public ReadOnly Property LinkToTxn As New ILinkToTxn
        Public ReadOnly Property ItemRef As New IQBBaseRef
        Public ReadOnly Property Desc As New IQBStringType
        Public ReadOnly Property Quantity As New IQBQuanType
        Public ReadOnly Property Amount As New IQBAmountType
    End Class
    Public Class IItemLineAdd
        Inherits QBLineAdd
    End Class
    Public Class IInvoiceLineAdd
        Inherits QBLineAdd
    End Class
    Public Class IORItemLineAdd
        Public ReadOnly Property ItemLineAdd As New IItemLineAdd
    End Class
    Public Class IORInvoiceLineAdd
        Public ReadOnly Property InvoiceLineAdd As New IInvoiceLineAdd
    End Class
    Public Class IORItemLineAddList
        Inherits QBAppendList(Of IORItemLineAdd)
    End Class
    Public Class IORInvoiceLineAddList
        Inherits QBAppendList(Of IORInvoiceLineAdd)
    End Class

    ''' <summary>
    ''' An item receipt or an invoice. Each line linked to an order line (LinkToTxn) takes that
    ''' line's item, unit and rate, and raises its received or invoiced quantity by the line's
    ''' quantity (by what is left on it when no quantity is given). Nothing is written unless
    ''' every reference and link is found; the answer is the new transaction with its TxnID.
    ''' </summary>
    Public MustInherit Class QBTxnAdd
        Inherits QBRequest
        Public ReadOnly Property TxnDate As New IQBDateType
        Public ReadOnly Property Memo As New IQBStringType
        Public ReadOnly Property IncludeRetElementList As New IBSTRList
        ''' <summary>The elements of the new transaction and of the order its lines link to, and the order line's quantity they raise.</summary>
        Friend ReadOnly Kind, OrderKind, DoneQty As String
        Private ReadOnly m_answer As Func(Of XElement, Object)
        Friend Sub New(ByVal kind As String, ByVal orderKind As String, ByVal doneQty As String, ByVal answer As Func(Of XElement, Object))
            Me.Kind = kind
            Me.OrderKind = orderKind
            Me.DoneQty = doneQty
            m_answer = answer
        End Sub
        Friend MustOverride ReadOnly Property Lines As IEnumerable(Of QBLineAdd)
        ''' <summary>Adds the header elements after TxnID, or answers the error.</summary>
        Friend MustOverride Function Header(ByVal c As QBCompany, ByVal t As XElement) As IResponse

        Friend Overrides Function Run(ByVal c As QBCompany) As IResponse
            Dim now As String = QBCompany.Stamp()
            Dim t As New XElement(Kind, New XElement("TxnID", ""), New XElement("TimeCreated", now), New XElement("TimeModified", now))
            Dim err As IResponse = Header(c, t)
            If err IsNot Nothing Then Return err
            t.Add(New XElement("TxnDate", If(TxnDate.IsSet(), TxnDate.GetText(), now.Substring(0, 10))))
            QBXml.Put(t, "Memo", Memo)
            Dim raised As New List(Of KeyValuePair(Of XElement, Double))
            Dim total As Double = 0
            For Each l As QBLineAdd In Lines
                Dim line As New XElement(If(Kind = "InvoiceRet", "InvoiceLineRet", "ItemLineRet"), New XElement("TxnLineID", ""))
                Dim qty As Double = If(l.Quantity.IsSet(), l.Quantity.GetValue(), 0)
                Dim rate As Double = 0
                If l.LinkToTxn.TxnID.IsSet() Then
                    Dim order As XElement = c.FindTxn(OrderKind, l.LinkToTxn.TxnID.GetValue())
                    If order Is Nothing Then Return IResponse.Failed(3120, "The transaction " & l.LinkToTxn.TxnID.GetValue() & " that the " & Kind & " links to is not in the company file.")
                    Dim ol As XElement = order.Descendants().FirstOrDefault(Function(x) QBCompany.IsLine(x) AndAlso Not QBCompany.IsGroup(x) AndAlso QBXml.Text(x, "TxnLineID") = l.LinkToTxn.TxnLineID.GetAsString())
                    If ol Is Nothing Then Return IResponse.Failed(3120, "The line " & l.LinkToTxn.TxnLineID.GetAsString() & " of transaction " & l.LinkToTxn.TxnID.GetValue() & " is not in the company file.")
                    If ol.Element("ItemRef") IsNot Nothing Then line.Add(New XElement(ol.Element("ItemRef")))
                    If Not l.Quantity.IsSet() Then qty = Math.Max(0, QBXml.Num(ol, "Quantity", 1) - QBXml.Num(ol, DoneQty, 0))
                    rate = QBXml.Num(ol, "Rate", QBXml.Num(ol, "Amount", 0) / QBXml.Num(ol, "Quantity", 1))
                    If ol.Element("UnitOfMeasure") IsNot Nothing Then line.Add(New XElement(ol.Element("UnitOfMeasure")))
                    raised.Add(New KeyValuePair(Of XElement, Double)(ol, qty))
                ElseIf l.ItemRef.IsSet() Then
                    Dim item As XElement = c.FindRef(l.ItemRef, QBCompany.ItemKinds)
                    If item Is Nothing Then Return IResponse.Failed(3140, "There is an invalid reference to Item """ & QBCompany.RefText(l.ItemRef) & """ in the " & Kind & ".")
                    line.Add(QBXml.RefElement("ItemRef", item))
                    rate = QBXml.Num(item, If(OrderKind = "PurchaseOrderRet", "PurchaseCost", "SalesPrice"), 0)
                End If
                QBXml.Put(line, "Desc", l.Desc)
                If l.Quantity.IsSet() OrElse l.LinkToTxn.TxnID.IsSet() Then line.Add(New XElement("Quantity", XmlConvert.ToString(qty)))
                Dim amount As Double = If(l.Amount.IsSet(), l.Amount.GetValue(), Math.Round(qty * rate, 2))
                If line.Element("ItemRef") IsNot Nothing Then line.Add(New XElement("Amount", XmlConvert.ToString(amount)))
                total += amount
                t.Add(line)
            Next
            ' Only a Subtotal or TotalAmount is written here, and an invoice gets no sales tax.
            ' QuickBooks also works out an invoice's sales tax total and balance remaining, and
            ' this stub never does.
            t.Add(New XElement(If(Kind = "InvoiceRet", "Subtotal", "TotalAmount"), XmlConvert.ToString(total)))

            t.Element("TxnID").Value = c.NewID()
            For Each line As XElement In t.Elements().Where(Function(x) QBCompany.IsLine(x))
                line.Element("TxnLineID").Value = c.NewID()
            Next
            For Each r As KeyValuePair(Of XElement, Double) In raised
                r.Key.SetElementValue(DoneQty, XmlConvert.ToString(QBXml.Num(r.Key, DoneQty, 0) + r.Value))
                r.Key.Ancestors(OrderKind).First().SetElementValue("TimeModified", now)
            Next
            c.Root.Add(t)
            c.Save()
            Return IResponse.Ok(m_answer(c.Shape(t, IncludeRetElementList, New IBSTRList, True)))
        End Function
    End Class

    Public Class IItemReceiptAdd
        Inherits QBTxnAdd
        Public ReadOnly Property VendorRef As New IQBBaseRef
        Public ReadOnly Property ORItemLineAddList As New IORItemLineAddList
        Public Sub New()
            MyBase.New("ItemReceiptRet", "PurchaseOrderRet", "ReceivedQuantity", Function(x) New IItemReceiptRet(x))
        End Sub
        Friend Overrides ReadOnly Property Lines As IEnumerable(Of QBLineAdd)
            Get
                Return ORItemLineAddList.Items.Select(Function(a) CType(a.ItemLineAdd, QBLineAdd))
            End Get
        End Property
        Friend Overrides Function Header(ByVal c As QBCompany, ByVal t As XElement) As IResponse
            Dim vendor As XElement = c.FindRef(VendorRef, "VendorRet")
            If vendor Is Nothing Then Return IResponse.Failed(3140, "There is an invalid reference to Vendor """ & QBCompany.RefText(VendorRef) & """ in the item receipt.")
            t.Add(QBXml.RefElement("VendorRef", vendor))
            Return Nothing
        End Function
    End Class

    Public Class IInvoiceAdd
        Inherits QBTxnAdd
        Public ReadOnly Property CustomerRef As New IQBBaseRef
        Public ReadOnly Property ARAccountRef As New IQBBaseRef
        Public ReadOnly Property ItemSalesTaxRef As New IQBBaseRef
        Public ReadOnly Property CustomerSalesTaxCodeRef As New IQBBaseRef
        Public ReadOnly Property ORInvoiceLineAddList As New IORInvoiceLineAddList
        Public Sub New()
            MyBase.New("InvoiceRet", "SalesOrderRet", "Invoiced", Function(x) New IInvoiceRet(x))
        End Sub
        Friend Overrides ReadOnly Property Lines As IEnumerable(Of QBLineAdd)
            Get
                Return ORInvoiceLineAddList.Items.Select(Function(a) CType(a.InvoiceLineAdd, QBLineAdd))
            End Get
        End Property
        ''' <summary>Every reference set must be found; the ref number follows the highest one.</summary>
        Friend Overrides Function Header(ByVal c As QBCompany, ByVal t As XElement) As IResponse
            Dim refs As New List(Of Tuple(Of String, IQBBaseRef, String, String())) From {
                Tuple.Create("CustomerRef", CustomerRef, "Customer", {"CustomerRet"}),
                Tuple.Create("ARAccountRef", ARAccountRef, "Accounts Receivable Account", {"AccountRet"}),
                Tuple.Create("ItemSalesTaxRef", ItemSalesTaxRef, "Item Sales Tax", {"ItemSalesTaxRet", "ItemSalesTaxGroupRet"}),
                Tuple.Create("CustomerSalesTaxCodeRef", CustomerSalesTaxCodeRef, "Sales Tax Code", {"SalesTaxCodeRet"})}
            For Each r As Tuple(Of String, IQBBaseRef, String, String()) In refs
                If Not r.Item2.IsSet() AndAlso r.Item1 <> "CustomerRef" Then Continue For
                Dim x As XElement = c.FindRef(r.Item2, r.Item4)
                If x Is Nothing OrElse (r.Item1 = "ARAccountRef" AndAlso QBXml.Text(x, "AccountType") <> "AccountsReceivable") Then
                    Return IResponse.Failed(3140, "There is an invalid reference to " & r.Item3 & " """ & QBCompany.RefText(r.Item2) & """ in the invoice.")
                End If
                t.Add(QBXml.RefElement(r.Item1, x))
                If r.Item1 = "CustomerRef" AndAlso x.Element("BillAddress") IsNot Nothing Then t.Add(New XElement(x.Element("BillAddress")))
            Next
            Dim last As Long = 0
            For Each n As String In c.Root.Elements("InvoiceRet").Select(Function(x) QBXml.Text(x, "RefNumber"))
                Dim v As Long
                If Long.TryParse(n, v) AndAlso v > last Then last = v
            Next
            t.Add(New XElement("RefNumber", last + 1))
            Return Nothing
        End Function
    End Class

    ''' <summary>A to-do note in QuickBooks' reminders.</summary>
    Public Class IToDoAdd
        Inherits QBRequest
        Public ReadOnly Property Notes As New IQBStringType
        Friend Overrides Function Run(ByVal c As QBCompany) As IResponse
            If Not Notes.IsSet() OrElse Notes.GetValue() = "" Then Return IResponse.Failed(3180, "A to-do needs its Notes.")
            Dim now As String = QBCompany.Stamp()
            Dim t As New XElement("ToDoRet", New XElement("ListID", c.NewID()), New XElement("TimeCreated", now), New XElement("TimeModified", now),
                                  New XElement("Notes", Notes.GetValue()), New XElement("IsActive", "true"),
                                  New XElement("ReminderDate", now.Substring(0, 10)), New XElement("IsDone", "false"))
            c.Root.Add(t)
            c.Save()
            Return IResponse.Ok(Nothing)
        End Function
    End Class

    ''' <summary>Asks QuickBooks to show a transaction; the stand-in writes the request to standard error.</summary>
    Public Class ITxnDisplayMod
        Inherits QBRequest
        Public ReadOnly Property TxnDisplayModTxnType As New IQBENTxnDisplayModTxnTypeType
        Public ReadOnly Property TxnID As New IQBIDType
        Friend Overrides Function Run(ByVal c As QBCompany) As IResponse
            Dim kind As String = TxnDisplayModTxnType.GetAsString()
            If Not kind.StartsWith("tdmtt") Then Return IResponse.Failed(3020, "The transaction type """ & kind & """ cannot be shown.")
            kind = kind.Substring(5)
            Dim t As XElement = c.FindTxn(kind & "Ret", TxnID.GetAsString())
            If t Is Nothing Then Return IResponse.NotFound(TxnID.GetAsString())
            Console.Error.WriteLine("QuickBooks shows " & kind & " " & TxnID.GetValue() & " (ref number " & QBXml.Text(t, "RefNumber") & ")")
            Return IResponse.Ok(Nothing)
        End Function
    End Class
End Namespace
