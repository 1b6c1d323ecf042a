Imports Verification
Imports Purchase_Order_Verification
Imports Sales_Order_Verification
Imports Invoice_Verification

''' <summary>The main window's jobs, each through the part's own class on a company written for the test.</summary>
Public Class JobTests

    ''' <summary>
    ''' Drives each main-window job against a company written by Desk.Open, using the
    ''' purchase-order, sales-order and invoice parts. The jobs covered are loading by modified date
    ''' or ref number, the empty and error cases, printing, the transaction menu, help and the
    ''' options dialog. Txn and Line take the first row that matches a Select filter. Ids lists the
    ''' loaded TxnIDs sorted so that load order does not matter, and ClickMenu clicks a menu item by
    ''' its caption. Dialogs captures the message boxes and previews, and every window is closed in
    ''' Finally so that Globals.base is shut before the next test.
    ''' </summary>
    Private Shared Function Txn(ByVal w As MainWindow, ByVal id As String) As QBData.TransactionRow
        Return CType(w.QBD.Transaction.Select("TxnID = '" & id & "'")(0), QBData.TransactionRow)
    End Function

    Private Shared Function Line(ByVal w As MainWindow, ByVal id As String, ByVal item As String) As QBData.TxnLineRow
        ' The filter is built by concatenation, so id and item must not contain a single quote;
        ' with no match, indexing (0) throws.
        Return CType(w.QBD.TxnLine.Select("TxnID = '" & id & "' AND Name = '" & item & "'")(0), QBData.TxnLineRow)
    End Function

    Private Shared Function Ids(ByVal w As MainWindow) As String()
        Return (From r As QBData.TransactionRow In w.AllTxns() Select r.TxnID).OrderBy(Function(s) s).ToArray
    End Function

    Private Shared Sub ClickMenu(ByVal menu As ToolStripMenuItem, ByVal caption As String)
        ' The caption must match exactly, & mnemonic included; First throws when no item has it,
        ' and PerformClick runs the handler as a user's click would.
        menu.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = caption).PerformClick()
    End Sub

    <Fact>
    Public Sub PurchaseOrdersModifiedInTheRangeFillTheWindow()
        Dim w As MainWindow = Open(New QBPurchaseOrder)
        Try
            ' Only PO-1 was modified inside this range; the other two orders were modified
            ' earlier.
            w.LoadByDate(#11/15/2026#, #12/31/2026#)
            Assert.Equal({"PO-1"}, Ids(w))
            Assert.Equal(1, w.Transactions.Rows.Count)
            Assert.Equal("Vendor", w.Transactions.Columns("Name").HeaderText)
            Assert.Equal("Expected Date", w.Transactions.Columns("DDate").HeaderText)
            Assert.Equal("Received", w.Lines.Columns("PrevQty").HeaderText)
            Dim po As QBData.TransactionRow = Txn(w, "PO-1")
            Assert.Equal("Acme Supply", po.Name)
            Assert.Equal("Acme Supply" & vbCrLf & "1 Main St" & vbCrLf & "Springfield, IL 62701", po.Address1)
            Dim widget As QBData.TxnLineRow = Line(w, "PO-1", "Widget")
            ' 10 ordered and 4 received leave 6 remaining.
            Assert.Equal({10.0, 4.0, 6.0}, {widget.LineQty, widget.PrevQty, widget.RemQty})
            Assert.True(widget.HasSerial)
            Assert.Equal("ea", widget.Unit)
            ' Freight, a service line with an amount but no quantity, gets status Fix.
            Assert.Equal(StatusType.Fix, Line(w, "PO-1", "Freight").Status)
            Assert.Equal(2, w.Lines.Rows.Count)
        Finally
            Close(w)
        End Try
    End Sub

    <Fact>
    Public Sub SalesOrdersAndInvoicesModifiedInTheRangeFillTheWindow()
        Dim w As MainWindow = Open(New QBSalesOrder)
        Try
            w.LoadByDate(#12/1/2026#, #12/1/2026#)
            Assert.Equal({"SO-1"}, Ids(w))
            Assert.Equal("PO #", w.Transactions.Columns("PON").HeaderText)
            Assert.Equal("P-77", Txn(w, "SO-1").PON)
            ' Widget's PrevQty is the 1 already invoiced.
            Assert.Equal({5.0, 1.0}, {Line(w, "SO-1", "Widget").LineQty, Line(w, "SO-1", "Widget").PrevQty})
            ' The Bolt quantity 72 is the 48 and the 24 of the two group lines added together.
            Assert.Equal(72.0, Line(w, "SO-1", "Bolt").LineQty)
        Finally
            Close(w)
        End Try
        ' The same variable is reused for the invoice part once the first window is closed.
        w = Open(New QBInvoice)
        Try
            w.LoadByDate(#12/1/2026#, #12/1/2026#)
            Assert.Equal({"IN-1"}, Ids(w))
            Assert.False(w.Transactions.Columns.Contains("IsClosed"))
            ' The invoice line's remaining quantity equals its whole 3.
            Assert.Equal(3.0, Line(w, "IN-1", "Bolt").RemQty)
        Finally
            Close(w)
        End Try
    End Sub

    <Fact>
    Public Sub RefNumbersLoadARangeOneNumberOrAll()
        Dim w As MainWindow = Open(New QBPurchaseOrder)
        Try
            ' Ref numbers 12 and 30 fall inside 10 to 40, and 7 does not; one number alone loads
            ' just that order, and two empty bounds load every purchase order.
            w.LoadByRefN("10", "40")
            Assert.Equal({"PO-2", "PO-3"}, Ids(w))
            w.LoadByRefN("7", "")
            Assert.Equal({"PO-1"}, Ids(w))
            w.LoadByRefN("", "")
            Assert.Equal({"PO-1", "PO-2", "PO-3"}, Ids(w))
            Assert.Equal(4, w.QBD.TxnLine.Rows.Count)
        Finally
            Close(w)
        End Try
    End Sub

    <Fact>
    Public Sub ARangeWithoutTransactionsSaysSo()
        Dim part As New QBPurchaseOrder
        Dim w As MainWindow = Open(part)
        Try
            Using d As New Dialogs
                ' An empty range shows one message box, seen as caption and text, and leaves
                ' nothing loaded.
                w.LoadByDate(#1/1/2020#, #1/31/2020#)
                Assert.Equal({part.ProgramName & ": No Purchase Orders Found In Date Range"}, d.Seen)
            End Using
            Assert.Empty(Ids(w))
        Finally
            Close(w)
        End Try
    End Sub

    ''' <summary>The purchase order is deleted in QuickBooks between the list and its detail.</summary>
    <Fact>
    Public Sub AnErrorStatusIsShownAndNothingStaysLoaded()
        Dim part As New QBPurchaseOrder
        Dim w As MainWindow = Open(part)
        Try
            ' Hooks the part's first Label, whose text changes as loading moves on; when the text
            ' reaches the detail step, PO-1 is removed from the file, between listing the orders
            ' and reading their detail.
            AddHandler part.Controls.OfType(Of Label).First.TextChanged,
                Sub(s, e)
                    If Not CType(s, Label).Text.StartsWith("Getting Detail for Purchase Orders") Then Exit Sub
                    ' EditCompany also moves the file time forward, so the file counts as changed.
                    EditCompany(Sub(x) x.Elements("PurchaseOrderRet").First(Function(p) p.<TxnID>.Value = "PO-1").Remove())
                End Sub
            Using d As New Dialogs
                w.LoadByDate(#11/15/2026#, #12/31/2026#)
                ' Exactly one error dialog, naming the missing TxnID in quotes, and no
                ' transactions or lines remain afterward.
                Assert.Single(d.Seen)
                Assert.StartsWith(part.ProgramName & ": Error Getting Purchase Orders:", d.Seen(0))
                Assert.Contains("""PO-1""", d.Seen(0))
            End Using
            Assert.Empty(Ids(w))
            Assert.Equal(0, w.QBD.TxnLine.Rows.Count)
        Finally
            Close(w)
        End Try
    End Sub

    <Fact>
    Public Sub PrintMenusPreviewPickListsAndPackingSlips()
        Dim w As MainWindow = Open(New QBSalesOrder)
        Try
            w.LoadByRefN("", "")
            ' The sales-order part offers three print items; the purchase-order part below offers
            ' only the first two.
            Assert.Equal({"All Pick Lists", "Pick List", "Packing Slip"}, (From i As ToolStripItem In w.PrintMenu.DropDownItems Select i.Text).ToArray)
            ' Pick List and Packing Slip act on the selected row, so a row is selected first.
            w.Transactions.Rows(0).Selected = True
            Using d As New Dialogs
                ClickMenu(w.PrintMenu, "Pick List")
                ClickMenu(w.PrintMenu, "Packing Slip")
                Assert.Equal(2, d.Seen.Count)
                Assert.StartsWith("1 pages: ", d.Seen(0))
                Assert.Contains("Pick List - Sales Order #1001", d.Seen(0))
                ' The quantity 4 is the 5 ordered less the 1 invoiced.
                Assert.Matches("Widget +Blue widget +ea +4", d.Seen(0))
                Assert.Contains("Packing Slip - Sales Order #1001", d.Seen(1))
                ' Dialogs joins preview lines with vbLf, so the address is matched with vbLf.
                Assert.Contains("Billing Address:" & vbLf & "  Bob's Shop" & vbLf & "  Dayton, OH", d.Seen(1))
                Assert.Contains("PO #: P-77", d.Seen(1))
            End Using
        Finally
            Close(w)
        End Try
    End Sub

    <Fact>
    Public Sub APartWithoutPrintMenusGetsPickListsForEveryTransaction()
        Dim w As MainWindow = Open(New QBPurchaseOrder)
        Try
            w.LoadByRefN("", "")
            Assert.Equal({"All Pick Lists", "Pick List"}, (From i As ToolStripItem In w.PrintMenu.DropDownItems Select i.Text).ToArray)
            Using d As New Dialogs
                ClickMenu(w.PrintMenu, "All Pick Lists")
                ' One preview of three pages, one for each of the three purchase orders loaded.
                Assert.StartsWith("3 pages: ", d.Seen.Single)
                Assert.Contains("Purchase Order #12", d.Seen(0))
                Assert.Contains("Purchase Order #30", d.Seen(0))
            End Using
        Finally
            Close(w)
        End Try
    End Sub

    <Fact>
    Public Sub ShowInQuickBooksAsksForTheTransactionsType()
        Dim w As MainWindow = Open(New QBInvoice)
        ' Console.Error is redirected to capture what the menu writes, and is restored in Finally
        ' even when an assertion fails.
        Dim err As TextWriter = Console.Error
        Try
            w.LoadByRefN("5001", "")
            w.Transactions.Rows(0).Selected = True
            Dim sw As New StringWriter
            Console.SetError(sw)
            ' The second top-level menu holds the transaction commands.
            Dim txnMenu As ToolStripMenuItem = CType(w.MainMenuStrip.Items(1), ToolStripMenuItem)
            ClickMenu(txnMenu, "&Show in QuickBooks")
            Assert.Contains("QuickBooks shows Invoice IN-1 (ref number 5001)", sw.ToString)
        Finally
            Console.SetError(err)
            Close(w)
        End Try
    End Sub

    <Fact>
    Public Sub HelpOpensThePartsManualAtTheTopicOfItsKeys()
        Dim p As New QBSalesOrder
        Dim w As MainWindow = Open(p)
        Try
            Assert.Equal("Introduction.htm", p.HelpTopic("Main"))
            Assert.Equal(Path.Combine(Globals.AppPath, "Master SOV .NET Manual 2006.chm"), p.HelpFile)
        Finally
            Close(w)
        End Try
    End Sub

    ''' <summary>
    ''' Ticks Group, sets the location and barcode fields to the names Bin and UPC and presses OK,
    ''' which closes the dialog itself.
    ''' </summary>
    Private Shared Sub SetOptions(ByVal o As OptionsDialog)
        o.Group.Checked = True
        o.Location.Text = "Bin"
        o.Barcode.Text = "UPC"
        o.OK.PerformClick()
    End Sub

    <Fact>
    Public Sub TheOptionsSetGroupsAndTheCustomFieldsOfTheNextLoad()
        Dim part As New QBPurchaseOrder
        Dim co As XElement = SampleCompany()
        ' Gives Widget a UPC custom field of 0042 beside its Bin field of A-1.
        co.<ItemInventoryRet>.First.Add(<DataExtRet><DataExtName>UPC</DataExtName><DataExtValue>0042</DataExtValue></DataExtRet>)
        Dim w As MainWindow = Open(part, co)
        Try
            ' Each setting is reset for the test and deleted on dispose, so the dialog starts with
            ' grouping off and empty custom fields.
            Using g As IDisposable = Setting(part, "ItemFilters", "Group", "False"), l As IDisposable = Setting(part, "CustomFields", "Location", ""),
                  b As IDisposable = Setting(part, "CustomFields", "Barcode", ""), t As IDisposable = Setting(part, "Update", "TaxErrorToDo", "True")
                Using d As New Dialogs
                    d.Options = AddressOf SetOptions
                    ' The options are saved through the dialog before the load, so the load
                    ' already uses them.
                    ClickMenu(CType(w.MainMenuStrip.Items(0), ToolStripMenuItem), "&Options...")
                End Using
                w.LoadByRefN("", "")
                ' With grouping on, PO-3 shows a single Kit line, and its Bolt lines are not
                ' listed.
                Assert.Single(w.QBD.TxnLine.Select("TxnID = 'PO-3' AND Name = 'Kit'"))
                Assert.Empty(w.QBD.TxnLine.Select("TxnID = 'PO-3' AND Name = 'Bolt'"))
                ' The Widget line of the handheld file carries the name, the barcode value, the
                ' description and the location value, in that order.
                Assert.Contains("Widget" & vbTab & "0042" & vbTab & "Blue widget" & vbTab & "A-1" & vbTab, w.HandheldFile(Txn(w, "PO-1")))
            End Using
        Finally
            Close(w)
        End Try
    End Sub
End Class
