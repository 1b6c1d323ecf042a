Imports Verification
Imports Purchase_Order_Verification
Imports Sales_Order_Verification

''' <summary>Slips mended in the parts' posting, each shown by what posting gives.</summary>
Public Class PostSlipTests

    ''' <summary>"item quantity" of each item line, in order: the linked lines, then those over the order.</summary>
    Private Shared Function Items(ByVal txn As XElement, ByVal line As String) As String()
        ' Lines without an ItemRef are skipped. Each kept line becomes its item's FullName, a
        ' space and its Quantity, so a receipt line for two Widgets reads "Widget 2". The array
        ' keeps the lines in document order, so assertions can check line order as well as
        ' content.
        Return (From l In txn.Elements(line) Where l.<ItemRef>.Count > 0 Select l.<ItemRef>.<FullName>.Value & " " & l.<Quantity>.Value).ToArray
    End Function

    ''' <summary>Counted groups fill their component lines (the group multiplier was a comparison, 0).</summary>
    <Fact>
    Public Sub CountedGroupsOfAPurchaseOrderFillTheirComponentLines()
        Dim part As New QBPurchaseOrder
        ' Open shows the main window for this part. Close in the Finally block disposes it even
        ' when an assertion fails, so the next test starts without it.
        Dim w As MainWindow = Open(part)
        Try
            ' The Using block bounds the group setting, so it is in force for the load, the
            ' handheld receive and the post, but not for the reread of the company afterwards.
            Using Setting(part, "ItemFilters", "Group", "True")
                w.LoadByRefN("30", "")
                ' The handheld folder holds one counted file, T30.txt, for PO-3 (ref 30), with a
                ' single Kit row and the status Short.
                Using HandheldTests.Handheld(part, New Dictionary(Of String, String) From {{"T30.txt", HandheldTests.Counted("PO-3", "30", "Acme Supply", "Short", HandheldTests.DT("Kit", 5, 3))}})
                    w.ReceiveFromHandheld()
                End Using
                ' Post returns the messages it raised, so an empty result means the receipt posted
                ' without complaint.
                Assert.Empty(HandheldTests.Post(w))
            End Using
            ' The company is read again after posting. Single requires that exactly one item
            ' receipt was made.
            Dim ir As XElement = HandheldTests.Company().<ItemReceiptRet>.Single
            ' The counted Kits must come out as two component lines carrying 8 and 4.
            Assert.Equal({"8", "4"}, ir.<ItemLineRet>.Select(Function(l) l.<Quantity>.Value))
        Finally
            Close(w)
        End Try
    End Sub

    ''' <summary>
    ''' An order whose lines were all deleted after it was sent takes the counts as lines of their own (it threw),
    ''' once: a second Post finds only the negative rows of the over-counts, which hold no count to post (it wrote an empty one).
    ''' </summary>
    <Fact>
    Public Sub AnOrderWithoutLinesTakesTheCountsAsOverCountsOnce()
        Dim part As New QBPurchaseOrder
        Dim w As MainWindow = Open(part)
        Try
            w.LoadByRefN("7", "")
            Using HandheldTests.Handheld(part, New Dictionary(Of String, String) From {{"T7.txt", HandheldTests.Counted("PO-1", "7", "Acme Supply", "Short", HandheldTests.DT("Widget", 6, 2))}})
                w.ReceiveFromHandheld()
            End Using
            ' Every line of the first purchase order is removed after its count was received, so
            ' posting finds no order line to link the count to.
            EditCompany(Sub(co) co.<PurchaseOrderRet>.First.<PurchaseOrderLineRet>.Remove())
            ' The first Post reports the count as an item of its own: Widget with quantity 2.
            Assert.Contains("Item: Widget 2", HandheldTests.Post(w).Single)
            ' A second Post must raise nothing, so the count is posted only once.
            Assert.Empty(HandheldTests.Post(w))
            ' There is still one receipt, and it holds only the Widget 2 line.
            Assert.Equal({"Widget 2"}, Items(HandheldTests.Company().<ItemReceiptRet>.Single, "ItemLineRet"))
        Finally
            Close(w)
        End Try
        Dim so As New QBSalesOrder
        w = Open(so)
        Try
            ' Invoices need an account to post to. The setting holds for the load, the receive and
            ' both posts.
            Using Setting(so, "Update", "TxnAccount", "Accounts Receivable")
                w.LoadByRefN("1001", "")
                Using HandheldTests.Handheld(so, New Dictionary(Of String, String) From {{"T1001.txt", HandheldTests.Counted("SO-1", "1001", "Bob's Shop", "Short", HandheldTests.DT("Widget", 4, 1))}})
                    w.ReceiveFromHandheld()
                End Using
                ' Removes every child whose name starts with SalesOrderLine, which catches plain
                ' lines and line groups alike.
                EditCompany(Sub(co) co.<SalesOrderRet>.First.Elements.Where(Function(x) x.Name.LocalName.StartsWith("SalesOrderLine")).Remove())
                Assert.Contains("Item: Widget 1", HandheldTests.Post(w).Single)
                Assert.Empty(HandheldTests.Post(w))
            End Using
            ' IN-1 is left out of the search, so only the invoice this post made is checked.
            Assert.Equal({"Widget 1"}, Items(HandheldTests.Company().<InvoiceRet>.Single(Function(i) i.<TxnID>.Value <> "IN-1"), "InvoiceLineRet"))
        Finally
            Close(w)
        End Try
    End Sub

    ''' <summary>A sales order's counted group over-counts each component under its own name (the run name stayed the first's).</summary>
    <Fact>
    Public Sub ASalesOrdersGroupOverCountsEachComponentByName()
        Dim co As XElement = SampleCompany()
        ' A second sales order, SO-2 (ref 1002), whose Kit group of 1 holds two components: Bolt 2
        ' and Widget 1.
        co.Add(<SalesOrderRet><TxnID>SO-2</TxnID><TimeModified>2026-12-01T10:00:00</TimeModified><RefNumber>1002</RefNumber>
                   <CustomerRef><ListID>C1</ListID><FullName>Bob's Shop</FullName></CustomerRef>
                   <SalesOrderLineGroupRet><TxnLineID>SG9</TxnLineID><ItemGroupRef><ListID>I4</ListID><FullName>Kit</FullName></ItemGroupRef><Quantity>1</Quantity>
                       <SalesOrderLineRet><TxnLineID>S8</TxnLineID><ItemRef><ListID>I2</ListID><FullName>Bolt</FullName></ItemRef><Quantity>2</Quantity></SalesOrderLineRet>
                       <SalesOrderLineRet><TxnLineID>S9</TxnLineID><ItemRef><ListID>I1</ListID><FullName>Widget</FullName></ItemRef><Quantity>1</Quantity></SalesOrderLineRet>
                   </SalesOrderLineGroupRet></SalesOrderRet>)
        Dim part As New QBSalesOrder
        Dim w As MainWindow = Open(part, co)
        Try
            ' Both settings are needed together: group filtering keeps Kit as one line, and the
            ' account lets the invoice post.
            Using g As IDisposable = Setting(part, "ItemFilters", "Group", "True"), a As IDisposable = Setting(part, "Update", "TxnAccount", "Accounts Receivable")
                w.LoadByRefN("1002", "")
                ' Kit is counted Over, so posting has to add lines beyond the order's group.
                Using HandheldTests.Handheld(part, New Dictionary(Of String, String) From {{"T1002.txt", HandheldTests.Counted("SO-2", "1002", "Bob's Shop", "Over", HandheldTests.DT("Kit", 1, 2))}})
                    w.ReceiveFromHandheld()
                End Using
                ' The messages Post returns are not checked here; only the invoice lines are.
                HandheldTests.Post(w)
            End Using
            Dim inv As XElement = HandheldTests.Company().<InvoiceRet>.Single(Function(i) i.<TxnID>.Value <> "IN-1")
            ' The first two lines follow the order's group components. The last two are the
            ' over-count: one line per component under its own name, Bolt then Widget, each with
            ' 1, so Bolt is not multiplied by its 2 per group.
            Assert.Equal({"Bolt 2", "Widget 1", "Bolt 1", "Widget 1"}, Items(inv, "InvoiceLineRet"))
        Finally
            Close(w)
        End Try
    End Sub

    ''' <summary>A sales order without tax references posts without them after one with (they were kept from the order before).</summary>
    <Fact>
    Public Sub EachInvoiceTakesItsOwnOrdersTaxCodes()
        Dim co As XElement = SampleCompany()
        ' Adds sales tax item T1 and tax code T2 to the lists, plus SO-3 (ref 1003), a one-line
        ' Bolt order with no tax references.
        co.Add(<ItemSalesTaxRet><ListID>T1</ListID><FullName>State Tax</FullName></ItemSalesTaxRet>,
               <SalesTaxCodeRet><ListID>T2</ListID><Name>Tax</Name></SalesTaxCodeRet>,
               <SalesOrderRet><TxnID>SO-3</TxnID><TimeModified>2026-12-01T10:00:00</TimeModified><RefNumber>1003</RefNumber>
                   <CustomerRef><ListID>C1</ListID><FullName>Bob's Shop</FullName></CustomerRef>
                   <SalesOrderLineRet><TxnLineID>S10</TxnLineID><ItemRef><ListID>I2</ListID><FullName>Bolt</FullName></ItemRef><Quantity>5</Quantity></SalesOrderLineRet>
               </SalesOrderRet>)
        ' Only the first sales order gets tax references, and they carry a ListID alone.
        co.<SalesOrderRet>.First.Add(<ItemSalesTaxRef><ListID>T1</ListID></ItemSalesTaxRef>, <CustomerSalesTaxCodeRef><ListID>T2</ListID></CustomerSalesTaxCodeRef>)
        Dim part As New QBSalesOrder
        Dim w As MainWindow = Open(part, co)
        Try
            Using Setting(part, "Update", "TxnAccount", "Accounts Receivable")
                ' The two ref arguments bring in both orders, 1001 and 1003.
                w.LoadByRefN("1001", "1003")
                ' Every listed row is selected, so one receive and one post cover both orders.
                For Each r As DataGridViewRow In w.Transactions.Rows
                    r.Selected = True
                Next
                ' Both orders are counted Short, so each should yield an invoice of its own.
                Using HandheldTests.Handheld(part, New Dictionary(Of String, String) From {
                        {"T1001.txt", HandheldTests.Counted("SO-1", "1001", "Bob's Shop", "Short", HandheldTests.DT("Widget", 4, 1))},
                        {"T1003.txt", HandheldTests.Counted("SO-3", "1003", "Bob's Shop", "Short", HandheldTests.DT("Bolt", 5, 5))}})
                    w.ReceiveFromHandheld()
                End Using
                Assert.Empty(HandheldTests.Post(w))
            End Using
            Dim made As XElement() = HandheldTests.Company().<InvoiceRet>.Where(Function(i) i.<TxnID>.Value <> "IN-1").ToArray
            ' The first invoice names State Tax, which is matched from T1's list entry because the
            ' reference carried only a ListID. The second invoice has no ItemSalesTaxRef at all,
            ' so Value is Nothing rather than the first order's tax.
            Assert.Equal({"State Tax", Nothing}, made.Select(Function(i) i.<ItemSalesTaxRef>.<FullName>.Value))
        Finally
            Close(w)
        End Try
    End Sub

    ''' <summary>
    ''' Without whole groups, counts of a group's component items are posted as counted (they were
    ''' multiplied by the component's quantity per group).
    ''' </summary>
    <Fact>
    Public Sub ComponentCountsArePostedAsCounted()
        Dim part As New QBPurchaseOrder
        Dim w As MainWindow = Open(part)
        Try
            w.LoadByRefN("30", "")
            Using HandheldTests.Handheld(part, New Dictionary(Of String, String) From {{"T30.txt", HandheldTests.Counted("PO-3", "30", "Acme Supply", "Received", HandheldTests.DT("Bolt", 20, 20))}})
                w.ReceiveFromHandheld()
            End Using
            Assert.Empty(HandheldTests.Post(w))
            ' The 20 counted Bolts post unmultiplied: 8 on the order's line and 12 over it,
            ' summing to 20.
            Assert.Equal({"Bolt 8", "Bolt 12"}, Items(HandheldTests.Company().<ItemReceiptRet>.Single, "ItemLineRet"))
        Finally
            Close(w)
        End Try
        Dim so As New QBSalesOrder
        w = Open(so)
        Try
            Using Setting(so, "Update", "TxnAccount", "Accounts Receivable")
                w.LoadByRefN("1001", "")
                Using HandheldTests.Handheld(so, New Dictionary(Of String, String) From {{"T1001.txt", HandheldTests.Counted("SO-1", "1001", "Bob's Shop", "Short", HandheldTests.DT("Bolt", 72, 72))}})
                    w.ReceiveFromHandheld()
                End Using
                Assert.Empty(HandheldTests.Post(w))
            End Using
            ' Likewise, 72 counted Bolts split as 48 against the order's line and 24 over it.
            Assert.Equal({"Bolt 48", "Bolt 24"}, Items(HandheldTests.Company().<InvoiceRet>.Single(Function(i) i.<TxnID>.Value <> "IN-1"), "InvoiceLineRet"))
        Finally
            Close(w)
        End Try
    End Sub
End Class
