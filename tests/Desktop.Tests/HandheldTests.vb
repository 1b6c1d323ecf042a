Imports Verification
Imports Purchase_Order_Verification
Imports Sales_Order_Verification

''' <summary>Sending to the handheld, receiving its counts, refreshing their details and posting them.</summary>
Public Class HandheldTests

    ''' <summary>A transaction file as the handheld writes it back: HD, then DT lines with counts, each with its LI lines.</summary>
    Friend Shared Function Counted(ByVal txnID As String, ByVal refN As String, ByVal who As String, ByVal status As String, ByVal ParamArray recs() As String) As String
        ' Builds the tab-separated transaction files the handheld writes back and drops them into
        ' a temporary handheld folder named by the part's Handheld/Path setting. Each test then
        ' drives a MainWindow from Desk.Open through receive, post and detail refresh, for the
        ' purchase-order and sales-order parts. The tests check the window's QBData tables and the
        ' company file afterward. Counted and DT make the file text, Handheld places the files and
        ' returns the setting's undo, Company rereads the file that posting wrote to, and Post
        ' runs a post under Dialogs to collect what it showed. Each test loads its transaction by
        ' ref number before receiving.
        Return String.Join(vbCrLf, {String.Join(vbTab, {"HD", txnID, refN, who, "12/10/2026", status, "1", ""})}.Concat(recs)) & vbCrLf
    End Function

    ''' <summary>
    ''' Returns one 14-field DT record in which qty appears twice, once as text and once rounded by
    ''' CInt, with the unit "ea" and the flags "True" and "False". DT("Widget", 6, 2) gives DT,
    ''' Widget, three empty fields, 6, 2, True, False, ea, empty, 1, 6, empty. Counted puts such
    ''' records after its HD line, joins all lines with CR LF and ends with one more.
    ''' </summary>
    Friend Shared Function DT(ByVal name As String, ByVal qty As Double, ByVal cnt As Double, Optional ByVal ucnv As Double = 1) As String
        Return String.Join(vbTab, {"DT", name, "", "", "", CStr(qty), CStr(cnt), "True", "False", "ea", "", CStr(ucnv), CStr(CInt(qty)), ""})
    End Function

    ''' <summary>Puts the counted files and LStat.txt into the handheld folder's Exports, as its Send does.</summary>
    Friend Shared Function Handheld(ByVal part As QBAccountBase.QBBaseClass, ByVal files As Dictionary(Of String, String)) As IDisposable
        Dim hh As String = NewFolder()
        ' The files go into Exports under the new folder; the send test reads what the send writes
        ' from Imports.
        Directory.CreateDirectory(Path.Combine(hh, "Exports"))
        For Each f As KeyValuePair(Of String, String) In files
            File.WriteAllText(Path.Combine(hh, "Exports", f.Key), f.Value)
        Next
        ' Disposing the result only deletes the setting; the folder and whatever the receive
        ' leaves in it stay, so a test can inspect Exports inside the Using block.
        Return Setting(part, "Handheld", "Path", hh)
    End Function

    Friend Shared Function Company() As XElement
        ' Rereads the file from disk on every call, so the result includes what posting wrote
        ' after Open.
        Return XElement.Load(Environment.GetEnvironmentVariable("QBFC_COMPANY_FILE"))
    End Function

    Friend Shared Function Post(ByVal w As MainWindow) As List(Of String)
        ' Dialogs closes any message box Post shows, which would otherwise block the test; an
        ' empty result means Post showed nothing.
        Using d As New Dialogs
            w.Post()
            Return d.Seen
        End Using
    End Function

    <Fact>
    Public Sub SendWritesTheFileTheHandheldReads()
        Dim part As New QBPurchaseOrder
        Dim w As MainWindow = Open(part)
        Dim hh As String = NewFolder()
        Try
            Using Setting(part, "Handheld", "Path", hh)
                ' The transaction has to be loaded before the send, and the Handheld/Path setting
                ' must still be in place while the send runs.
                w.LoadByRefN("7", "")
                w.SendToHandheld()
            End Using
            ' The handheld program's own ScanData lists and opens the file, as after its Get and Scan.
            Mobile_Verification.ScanData.DataDir = Path.Combine(hh, "Imports")
            Dim sd As New Mobile_Verification.ScanData
            sd.TRANS.Fill()
            Dim t As Mobile_Verification.ScanData.TRANSRow = sd.TRANS.FindByREFN("7")
            t.LoadFile()
            Assert.Equal({"PO-1", "Acme Supply", #12/10/2026#.ToShortDateString, "Open", "1"}, {t.TXNID, t.WHO, t.TDATE, t.STATUS, CStr(t.MODE)})
            Assert.True(Mobile_Verification.ScanData.LIMode.IsSerial)
            ' Single: only the Widget line is sent, with 6, the 10 ordered less the 4 already
            ' received; the Freight line, which has no quantity, is absent.
            Dim d As Mobile_Verification.ScanData.DETAILRow = sd.DETAIL.Cast(Of Mobile_Verification.ScanData.DETAILRow).Single
            Assert.Equal({"Widget", "Blue widget", "6", "0", "6", "ea", "1", "True", "False"}, {d.NAME, d.DSC, CStr(d.QTY), CStr(d.CNT), CStr(d.SQTY), d.UNT, CStr(d.UCNV), CStr(d.SER), CStr(d.LOT)})
            ' After the send, the window's transaction row is marked Sent.
            Assert.Equal("Sent", CType(w.QBD.Transaction.Rows(0), QBData.TransactionRow).Status)
        Finally
            Close(w)
        End Try
    End Sub

    <Fact>
    Public Sub ReceiveKeepsTheCountsAndSerialNumbers()
        Dim part As New QBPurchaseOrder
        Dim w As MainWindow = Open(part)
        Try
            w.LoadByRefN("7", "")
            Dim files As New Dictionary(Of String, String) From {
                {"T7.txt", Counted("PO-1", "7", "Acme Supply", "Short", DT("Widget", 6, 2), "LI" & vbTab & "SN1" & vbTab & "1", "LI" & vbTab & "SN2" & vbTab & "1")},
                {"T1001.txt", Counted("SO-1", "1001", "Bob's Shop", "Short", DT("Widget", 4, 1))},
                {"LStat.txt", "PO-1" & vbTab & "Short" & vbTab & "SO-1" & vbTab & "Short" & vbTab & "##STOP##" & vbCrLf}}
            Using Handheld(part, files)
                w.ReceiveFromHandheld()
                ' The sales order's file is not loaded here: it stays for the sales-order program.
                Assert.Equal({"T1001.txt"}, Directory.GetFiles(Path.Combine(w.HandheldFolder, "Exports")).Select(Function(f) Path.GetFileName(f)))
            End Using
            ' One update row for the counted Widget: Qty is the counted 2, not the 6 expected, and
            ' the row starts Selected.
            Dim u As QBData.UpdateRow = CType(w.QBD.Update.Rows(0), QBData.UpdateRow)
            Assert.Equal({"PO-1", "Widget", "7", "Acme Supply", "2", "True"}, {u.TxnID, u._Item, u.RefN, u.Entity, CStr(u.Qty), CStr(u.Selected)})
            ' Each LI line after the DT record becomes one detail row, in file order.
            Assert.Equal({"SN1", "SN2"}, (From r As DataRow In w.QBD.LineDetailData.Rows Select CStr(r("Detail"))).ToArray)
            ' The transaction takes the Short status the handheld reported.
            Assert.Equal("Short", CType(w.QBD.Transaction.Rows(0), QBData.TransactionRow).Status)
            Assert.Equal(2.0, CType(w.QBD.TxnLine.Select("Name = 'Widget'")(0), QBData.TxnLineRow).ScanQty)
            Dim q As New QBData
            ' A second QBData that carries only the file info, given to a new window, still gets
            ' back the one update and the two details, so the received rows are kept beyond the
            ' first window's tables.
            q.QBFileInfo.Merge(w.QBD.QBFileInfo)
            Dim again As New MainWindow(part, q)
            Assert.Equal(1, again.QBD.Update.Rows.Count)
            Assert.Equal(2, again.QBD.LineDetailData.Rows.Count)
            ' This window was never shown, so Dispose is enough; Close, which shuts Globals.base,
            ' is left to the Finally.
            again.Dispose()
        Finally
            Close(w)
        End Try
    End Sub

    <Fact>
    Public Sub PostingMakesAnItemReceiptOfTheCountsWithTheirSerialNumbers()
        Dim part As New QBPurchaseOrder
        Dim w As MainWindow = Open(part)
        Try
            w.LoadByRefN("7", "")
            Using Handheld(part, New Dictionary(Of String, String) From {
                    {"T7.txt", Counted("PO-1", "7", "Acme Supply", "Short", DT("Widget", 6, 2), "LI" & vbTab & "SN1" & vbTab & "1", "LI" & vbTab & "SN2" & vbTab & "1")}})
                w.ReceiveFromHandheld()
            End Using
            ' Posting a short count shows no dialog.
            Assert.Empty(Post(w))
            Dim ir As XElement = Company().<ItemReceiptRet>.Single
            ' The scan name starts with the desktop-tests- prefix that Desk gives the temporary
            ' file and folder names.
            Assert.StartsWith("Created By " & part.ProgramName & " Scan By: desktop-tests-", ir.<Memo>.Value)
            ' The first receipt line holds the counted 2, and the second carries the serial
            ' numbers joined by a comma and a space.
            Assert.Equal({"2", "SN1, SN2"}, {ir.<ItemLineRet>(0).<Quantity>.Value, ir.<ItemLineRet>(1).<Desc>.Value})
            ' Received on the order goes from 4 to 6 once the 2 counted are posted, and the posted
            ' update row is removed.
            Assert.Equal("6", Company().<PurchaseOrderRet>.First.<PurchaseOrderLineRet>.First.<ReceivedQuantity>.Value)
            Assert.Equal(0, w.QBD.Update.Rows.Count)
        Finally
            Close(w)
        End Try
    End Sub

    <Fact>
    Public Sub AnOverCountIsReceivedApartAndTakenBack()
        Dim part As New QBPurchaseOrder
        Dim w As MainWindow = Open(part)
        Try
            w.LoadByRefN("7", "")
            Using Handheld(part, New Dictionary(Of String, String) From {{"T7.txt", Counted("PO-1", "7", "Acme Supply", "Over", DT("Widget", 6, 8))}})
                w.ReceiveFromHandheld()
            End Using
            Dim seen As List(Of String) = Post(w)
            ' Counting 8 against 6 remaining is over by 2; the single message names the item and
            ' the excess.
            Assert.Contains("over count:" & vbCrLf & "Item: Widget 2" & vbCrLf, seen.Single)
            Dim lines As XElement() = Company().<ItemReceiptRet>.Single.<ItemLineRet>.ToArray
            ' The receipt takes the 6 remaining as one line and the extra 2 as another.
            Assert.Equal({"6", "2"}, lines.Select(Function(l) l.<Quantity>.Value))
            Dim back As QBData.UpdateRow = CType(w.QBD.Update.Rows(0), QBData.UpdateRow)
            ' An unselected update of -2 stays behind to take the excess back.
            Assert.Equal({"Widget", "-2", "False"}, {back._Item, CStr(back.Qty), CStr(back.Selected)})
        Finally
            Close(w)
        End Try
    End Sub

    <Fact>
    Public Sub APurchaseOrderWithoutVendorGetsAToDo()
        Dim co As XElement = SampleCompany()
        ' PO-4 has no VendorRef, and its one line names its item without a ListID.
        co.Add(<PurchaseOrderRet><TxnID>PO-4</TxnID><TimeModified>2026-09-01T10:00:00</TimeModified><RefNumber>40</RefNumber>
                   <PurchaseOrderLineRet><TxnLineID>L9</TxnLineID><ItemRef><FullName>Bolt</FullName></ItemRef><Quantity>5</Quantity></PurchaseOrderLineRet>
               </PurchaseOrderRet>)
        Dim part As New QBPurchaseOrder
        Dim w As MainWindow = Open(part, co)
        Try
            w.LoadByRefN("40", "")
            Using Handheld(part, New Dictionary(Of String, String) From {{"T40.txt", Counted("PO-4", "40", "", "Short", DT("Bolt", 5, 3))}})
                w.ReceiveFromHandheld()
            End Using
            ' Posting reports the missing vendor in a single message, adds the to-do checked
            ' below, makes no receipt and keeps the update row.
            Assert.EndsWith(": PO #40 Has No Vendor." & vbCrLf, Post(w).Single)
            Assert.Equal("Add vendor to purchase order # 40 so it may be used to create an item receipt.", Company().<ToDoRet>.Single.<Notes>.Value)
            Assert.Empty(Company().<ItemReceiptRet>)
            Assert.Equal(1, w.QBD.Update.Rows.Count)
        Finally
            Close(w)
        End Try
    End Sub

    <Fact>
    Public Sub PostingMakesAnInvoiceOnTheChosenAccount()
        Dim part As New QBSalesOrder
        Dim w As MainWindow = Open(part)
        Try
            w.LoadByRefN("1001", "")
            Using Handheld(part, New Dictionary(Of String, String) From {{"T1001.txt", Counted("SO-1", "1001", "Bob's Shop", "Filled", DT("Widget", 4, 3), "LI" & vbTab & "SN7" & vbTab & "3")}})
                w.ReceiveFromHandheld()
            End Using
            Dim seen As List(Of String) = Post(w)
            ' The only dialog is the account choice, which lists the accounts-receivable account
            ' by number and name and leaves out the bank account; Dialogs answers it OK.
            Assert.Equal({"accounts: 1200 Accounts Receivable"}, seen)
            Dim inv As XElement = Company().<InvoiceRet>.Single(Function(i) i.<TxnID>.Value <> "IN-1")
            Assert.Equal("Accounts Receivable", inv.<ARAccountRef>.<FullName>.Value)
            Assert.Equal("Bob's Shop", inv.<CustomerRef>.<FullName>.Value)
            ' The counted 3 becomes the invoice quantity, and the serial line carries its count in
            ' parentheses, unlike the purchase-order receipt.
            Assert.Equal({"3", "SN7 (3)"}, {inv.<InvoiceLineRet>(0).<Quantity>.Value, inv.<InvoiceLineRet>(1).<Desc>.Value})
            ' Invoiced on the order's Widget line moves from 1 to 4.
            Assert.Equal("4", Company().<SalesOrderRet>.Single.<SalesOrderLineRet>.First.<Invoiced>.Value)
        Finally
            ' Removes the Update/TxnAccount setting, in case the account choice was kept there, so
            ' it does not reach later tests of the same program.
            DeleteSetting(part.ProgramName, "Update", "TxnAccount")
            Close(w)
        End Try
    End Sub

    <Fact>
    Public Sub RefreshDetailsUpdatesTheKeptRecordsAndFlagsDeletedOnes()
        Dim part As New QBPurchaseOrder
        Dim w As MainWindow = Open(part)
        Try
            ' PO-9 is not in the company and PO-1 is; both rows start with ref "old" and one
            ' serial.
            For Each id As String In {"PO-9", "PO-1"}
                Dim d As QBData.LineDetailDataRow = CType(w.QBD.LineDetailData.NewRow, QBData.LineDetailDataRow)
                d.TxnID = id
                d.RefN = "old"
                d("Detail") = "SN1"
                w.QBD.LineDetailData.Rows.Add(d)
            Next
            w.RefreshDetails()
            Dim po1 As QBData.LineDetailDataRow = CType(w.QBD.LineDetailData.Select("TxnID = 'PO-1'")(0), QBData.LineDetailDataRow)
            Dim po9 As QBData.LineDetailDataRow = CType(w.QBD.LineDetailData.Select("TxnID = 'PO-9'")(0), QBData.LineDetailDataRow)
            ' The row for the existing order takes its current ref and vendor; the row for the
            ' missing one keeps its old ref and is flagged TxnDeleted rather than removed.
            Assert.Equal({"7", "Acme Supply", "False"}, {po1.RefN, po1.Entity, CStr(po1.TxnDeleted)})
            Assert.Equal({"old", "True"}, {po9.RefN, CStr(po9.TxnDeleted)})
        Finally
            Close(w)
        End Try
    End Sub
End Class
