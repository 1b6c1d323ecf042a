' Reads purchase orders through a QBFC session and builds verification rows from them, then turns
' selected scan results back into item receipts linked to those orders. Two query paths, one by
' modified-date range and one by reference-number range, fill the Transaction table with IDs and
' numbers. GetPurchaseOrderDetail then re-queries the orders in batches and fills header fields
' and TxnLine rows through ParsePurchaseOrderDetail and the GetLine overloads. On the return path,
' CreateNewTxn groups selected Update rows by scanner and order. For each group it calls
' MakeItemReceipt, which records the order's vendor in m_lastvendor for SendItemReceipt to read.
Imports QBAccountBase.QBBaseClass
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports Verification

Partial Public Class QBPurchaseOrder
    Inherits QBAccountBase.QBBaseClass

    ''' <summary>
    ''' Vendor ListID of the order most recently re-read by MakeItemReceipt, or empty when that
    ''' order had none or the query failed. SendItemReceipt reads it right after MakeItemReceipt, so
    ''' the two calls must stay in that order for each receipt.
    ''' </summary>
    Private m_lastvendor As String

    ''' <summary>
    ''' This and the fixed overrides through ProgramName give the base class its purchase-order
    ''' wording (vendor, expected date, received) and flags; none of them read state.
    ''' </summary>
    Public Overrides ReadOnly Property TxnType() As Integer
        Get
            Return 3
        End Get
    End Property

    Public Overrides ReadOnly Property TxnLong() As String
        Get
            Return "Purchase Order"
        End Get
    End Property
    Public Overrides ReadOnly Property TxnShort() As String
        Get
            Return "PO"
        End Get
    End Property

    Public Overrides ReadOnly Property [Date]() As String
        Get
            Return "Expected Date"
        End Get
    End Property

    Public Overrides ReadOnly Property Entity() As String
        Get
            Return "Vendor"
        End Get
    End Property

    Public Overrides ReadOnly Property Address1() As String
        Get
            Return "Vendor's"
        End Get
    End Property

    Public Overrides ReadOnly Property Address2() As String
        Get
            Return "Shipping"
        End Get
    End Property

    Public Overrides ReadOnly Property CompletedInFull() As String
        Get
            Return "Received In Full"
        End Get
    End Property

    Public Overrides ReadOnly Property Completed() As String
        Get
            Return "Received"
        End Get
    End Property

    Public Overrides ReadOnly Property ShowClosed() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property ProgramName() As String
        Get
            Return "TalviTra Purchase Order Verification"
        End Get
    End Property

    ''' <summary>
    ''' Both QueryTxns overloads hand the base class's query straight to the matching
    ''' GetPurchaseOrders, which also loads full detail before returning.
    ''' </summary>
    Protected Overrides Sub QueryTxns(ByVal FromDate As System.DateTime, ByVal ToDate As System.DateTime, ByRef QBD As Verification.QBData)
        GetPurchaseOrders(FromDate, ToDate, QBD)
    End Sub

    Protected Overrides Sub QueryTxns(ByVal FromRefN As String, ByVal ToRefN As String, ByRef QBD As Verification.QBData)
        GetPurchaseOrders(FromRefN, ToRefN, QBD)
    End Sub

    ''' <summary>
    ''' Fills QBD.Transaction with only TxnID and RefN for orders modified between the two dates,
    ''' then loads their detail. Every QBFC request in this class is built from the country and XML
    ''' version in QBFileInfo(0), so that row must exist first.
    ''' </summary>
    Private Sub GetPurchaseOrders(ByVal FromDate As DateTime, ByVal ToDate As DateTime, ByRef QBD As Verification.QBData)
        Dim i As Integer

        Show()
        Text = "Getting Purchase Orders"

        Dim msgSetReq As Interop.QBFC10.IMsgSetRequest = sess.CreateMsgSetRequest(QBD.QBFileInfo(0).Country, _
                                                                                  QBD.QBFileInfo(0).XmlMajor, QBD.QBFileInfo(0).XmlMinor)
        With msgSetReq.AppendPurchaseOrderQueryRq
            ' filter by date range
            With .ORTxnQuery.TxnFilter.ORDateRangeFilter.ModifiedDateRangeFilter
                ' The filter is on modification time, not on the order's own date, so an old order
                ' edited inside the range is included.
                .FromModifiedDate.SetValue(FromDate, True)
                .ToModifiedDate.SetValue(ToDate, True)
            End With
            ' for current filters in case that a version less than 4.0 is
            ' being used there are no filters
            If QBD.QBFileInfo(0).XmlMajor >= 4 Then
                ' For XML versions 4 and up the reply is trimmed to these two elements. Older
                ' versions return full records, of which only these two are read here.
                .IncludeRetElementList.Add("TxnID")
                .IncludeRetElementList.Add("RefNumber")
            End If
        End With
        Dim msgSetRes As Interop.QBFC10.IMsgSetResponse = sess.DoRequests(msgSetReq)
        ' Status 0 is success and 1 means nothing matched. Both error paths still fall through to
        ' ZeroPad and the detail load, which does nothing on an empty Transaction table.
        If msgSetRes.ResponseList.GetAt(0).StatusCode <> 0 Then ' error
            If msgSetRes.ResponseList.GetAt(0).StatusCode <> 1 Then ' != no records error
                Hide()
                MsgBox("Error Getting Purchase Orders:" & vbNewLine & msgSetRes.ResponseList.GetAt(0).StatusMessage, MsgBoxStyle.Critical, base.ProgramName)
            Else
                MsgBox("No Purchase Orders Found In Date Range", MsgBoxStyle.Critical, base.ProgramName)
            End If
        Else
            Dim rets As Interop.QBFC10.IPurchaseOrderRetList
            rets = CType(msgSetRes.ResponseList.GetAt(0).Detail, Interop.QBFC10.IPurchaseOrderRetList)

            ' Each returned order becomes a new Transaction row. An order with no reference number
            ' gets an empty RefN rather than a null, so later string work on RefN does not meet
            ' DBNull.
            For i = 0 To rets.Count - 1
                Dim r As QBData.TransactionRow = QBD.Transaction.NewTransactionRow
                Dim ret As Interop.QBFC10.IPurchaseOrderRet = rets.GetAt(i)
                r.TxnID = ret.TxnID.GetValue()
                If Not ret.RefNumber Is Nothing Then
                    r.RefN = ret.RefNumber.GetValue
                Else
                    r.RefN = String.Empty
                End If
                QBD.Transaction.AddTransactionRow(r)
            Next
        End If

        ' ZeroPad runs on RefN before the detail load. GetPurchaseOrderDetail uses the first and
        ' last RefN of each batch in its progress text.
        ZeroPad(QBD, "Transaction", "RefN")

        GetPurchaseOrderDetail(QBD)

        Hide()
    End Sub
    ''' <summary>
    ''' Same flow as the date overload, but the filter is chosen from whichever reference numbers
    ''' are given.
    ''' </summary>
    Private Sub GetPurchaseOrders(ByVal FromRefN As String, ByVal ToRefN As String, ByRef QBD As Verification.QBData)
        Dim i As Integer

        Show()
        Text = "Getting Purchase Orders"

        Dim msgSetReq As Interop.QBFC10.IMsgSetRequest = sess.CreateMsgSetRequest(QBD.QBFileInfo(0).Country, _
                                                                                  QBD.QBFileInfo(0).XmlMajor, QBD.QBFileInfo(0).XmlMinor)
        With msgSetReq.AppendPurchaseOrderQueryRq
            ' filter by reference number range
            If Not String.IsNullOrEmpty(FromRefN) AndAlso Not String.IsNullOrEmpty(ToRefN) Then
                ' With both bounds set, a range filter is used. With only one set, that single
                ' number is matched exactly instead. With neither set, no filter is added to the
                ' query.
                With .ORTxnQuery.TxnFilter.ORRefNumberFilter.RefNumberRangeFilter
                    .FromRefNumber.SetValue(FromRefN)
                    .ToRefNumber.SetValue(ToRefN)
                End With
            ElseIf Not String.IsNullOrEmpty(FromRefN) Then
                .ORTxnQuery.RefNumberList.Add(FromRefN)
            ElseIf Not String.IsNullOrEmpty(ToRefN) Then
                .ORTxnQuery.RefNumberList.Add(ToRefN)
            End If

            ' for current filters in case that a version less than 4.0 is
            ' being used there are no filters
            If QBD.QBFileInfo(0).XmlMajor >= 4 Then
                .IncludeRetElementList.Add("TxnID")
                .IncludeRetElementList.Add("RefNumber")
            End If

        End With

        Dim msgSetRes As Interop.QBFC10.IMsgSetResponse = sess.DoRequests(msgSetReq)
        If msgSetRes.ResponseList.GetAt(0).StatusCode <> 0 Then ' error
            If msgSetRes.ResponseList.GetAt(0).StatusCode <> 1 Then ' != no records error
                Hide()
                MsgBox("Error Getting Purchase Orders:" & vbNewLine & msgSetRes.ResponseList.GetAt(0).StatusMessage, MsgBoxStyle.Critical, base.ProgramName)
            Else
                MsgBox("No Purchase Orders Found In Range", MsgBoxStyle.Critical, base.ProgramName)
            End If
        Else
            Dim rets As Interop.QBFC10.IPurchaseOrderRetList
            rets = CType(msgSetRes.ResponseList.GetAt(0).Detail, Interop.QBFC10.IPurchaseOrderRetList)

            For i = 0 To rets.Count - 1
                Dim r As QBData.TransactionRow = QBD.Transaction.NewTransactionRow
                Dim ret As Interop.QBFC10.IPurchaseOrderRet = rets.GetAt(i)
                r.TxnID = ret.TxnID.GetValue()
                If Not ret.RefNumber Is Nothing Then
                    r.RefN = ret.RefNumber.GetValue
                Else
                    r.RefN = String.Empty
                End If
                QBD.Transaction.AddTransactionRow(r)
            Next
        End If

        ZeroPad(QBD, "Transaction", "RefN")

        GetPurchaseOrderDetail(QBD)

        Hide()

    End Sub

    ''' <summary>
    ''' Requests full records for every row in QBD.Transaction, 50 TxnIDs per request, and passes
    ''' each returned order to ParsePurchaseOrderDetail. With 120 rows, the batches cover rows 0–49,
    ''' 50–99 and 100–119. A failing batch other than status 1 empties both Transaction and TxnLine
    ''' and stops.
    ''' </summary>
    Private Sub GetPurchaseOrderDetail(ByRef QBD As Verification.QBData)
        Dim o, st As Integer
        st = 0
        Dim tmpRefN As String = String.Empty
        Dim msgSetReq As Interop.QBFC10.IMsgSetRequest = sess.CreateMsgSetRequest(QBD.QBFileInfo(0).Country, _
                                                                                  QBD.QBFileInfo(0).XmlMajor, QBD.QBFileInfo(0).XmlMinor)
        ' st is the index of the next row to send and is shared by the outer and inner loops. The
        ' outer loop ends once the inner For runs to the end and leaves st at Rows.Count.
        While st < QBD.Transaction.Rows.Count
            ' The request object is reused, so it is cleared and a fresh query appended for each
            ' batch.
            msgSetReq.ClearRequests()
            Dim pos As Interop.QBFC10.IPurchaseOrderQuery = msgSetReq.AppendPurchaseOrderQueryRq()
            ' Owner ID 0 asks for data-extension (custom field) values, which
            ' ParsePurchaseOrderDetail and GetLine read through GetCustomField and
            ' GetItemCustomField.
            pos.OwnerIDList.Add(0)

            If QBD.QBFileInfo(0).XmlMajor >= 4 Then
                pos.IncludeRetElementList.Add("TxnID")
                pos.IncludeRetElementList.Add("VendorRef")
                pos.IncludeRetElementList.Add("ClassRef")
                pos.IncludeRetElementList.Add("TimeModified")
                pos.IncludeRetElementList.Add("ExpectedDate")
                pos.IncludeRetElementList.Add("DueDate")
                pos.IncludeRetElementList.Add("VendorAddress")
                pos.IncludeRetElementList.Add("ShipAddress")
                pos.IncludeRetElementList.Add("ShipMethodRef")
                pos.IncludeRetElementList.Add("VendorMsg")
                pos.IncludeRetElementList.Add("Memo")
                pos.IncludeRetElementList.Add("IsToBePrinted")
                pos.IncludeRetElementList.Add("PurchaseOrderLineRet")
                pos.IncludeRetElementList.Add("PurchaseOrderLineGroupRet")
                pos.IncludeRetElementList.Add("DataExtRet")
                pos.IncludeRetElementList.Add("IsManuallyClosed")
            End If
            ' Line items are required because the TxnLine rows are built from them.
            pos.IncludeLineItems.SetValue(True)

            ' The first RefN of the batch starts the progress label, and the last one is appended
            ' after the loop. Errors while reading either are ignored because the label is
            ' cosmetic.
            Try
                tmpRefN = QBD.Transaction(st).RefN
            Catch ex As Exception
            End Try

            ' The exit test fires at a multiple of 50 only when IDs are already queued. The first
            ' pass of a new batch therefore still adds its row: at st = 50 the list is empty after
            ' ClearRequests, so row 50 is added.
            For st = st To QBD.Transaction.Rows.Count - 1
                If st Mod 50 = 0 AndAlso pos.ORTxnQuery.TxnIDList.Count > 0 Then
                    Exit For
                End If
                pos.ORTxnQuery.TxnIDList.Add(QBD.Transaction(st).TxnID)
            Next
            Try
                tmpRefN = tmpRefN & " to " & QBD.Transaction(st - 1).RefN
            Catch ex As Exception
            End Try
            Text = "Getting Detail for Purchase Orders" & vbCrLf & tmpRefN

            Dim msgSetRes As Interop.QBFC10.IMsgSetResponse = sess.DoRequests(msgSetReq)

            ' Status 1 matches neither branch, so that batch adds nothing and the loop goes on to
            ' the next one.
            If msgSetRes.ResponseList.GetAt(0).StatusCode = 0 Then ' no error
                For o = 0 To CInt(msgSetRes.ResponseList.GetAt(0).Detail.Count - 1)
                    ParsePurchaseOrderDetail(QBD, msgSetRes.ResponseList.GetAt(0).Detail.GetAt(o))
                Next

            ElseIf msgSetRes.ResponseList.GetAt(0).StatusCode <> 1 Then ' != no records error
                Hide()
                MsgBox("Error Getting Purchase Orders:" & vbNewLine & msgSetRes.ResponseList.GetAt(0).StatusMessage, MsgBoxStyle.Critical, base.ProgramName)
                Show()
                Text = "Clearing Up Errors"

                ' Rows are deleted from the last index down, so deleting never shifts an index the
                ' loop has yet to visit.
                For st = QBD.Transaction.Rows.Count - 1 To 0 Step -1
                    QBD.Transaction(st).Delete()
                Next
                For st = QBD.TxnLine.Rows.Count - 1 To 0 Step -1
                    QBD.TxnLine(st).Delete()
                Next
                Exit Sub
            End If
        End While

    End Sub
    ''' <summary>
    ''' Copies one returned order onto its Transaction row, found by TxnID. It resets the row's
    ''' ItemCount and TotalAmount, then adds each order line through the GetLine overloads, which
    ''' accumulate both totals.
    ''' </summary>
    Private Sub ParsePurchaseOrderDetail(ByRef QBD As Verification.QBData, ByVal ret As Interop.QBFC10.IPurchaseOrderRet)
        Dim hr As QBData.TransactionRow = Nothing
        Try
            hr = CType(QBD.Transaction.Select("TxnID = '" & ret.TxnID.GetValue & "'")(0), QBData.TransactionRow)
        Catch ex As Exception

        End Try
        Text = "Getting Detail for Purchase Order:" & vbCrLf & hr.RefN

        With ret
            If Not .VendorRef Is Nothing AndAlso Not .VendorRef.FullName Is Nothing Then
                hr.Name = .VendorRef.FullName.GetValue
            End If
            If Not .ClassRef Is Nothing AndAlso Not .ClassRef.FullName Is Nothing Then
                hr._Class = .ClassRef.FullName.GetValue
            End If

            ' TimeModified is read without a null check, so it depends on the element being
            ' included in the response.
            hr.ModDate = .TimeModified.GetValue

            If Not .ExpectedDate Is Nothing Then
                hr.DDate = .ExpectedDate.GetValue
            End If
            If Not .DueDate Is Nothing Then
                hr.DueDate = .DueDate.GetValue
            End If

            ' The Boolean selects which of the row's two address sets SetAddress fills: True for
            ' the vendor address and False for shipping.
            SetAddress(True, hr, .VendorAddress, QBD.QBFileInfo(0).Country)
            SetAddress(False, hr, .ShipAddress, QBD.QBFileInfo(0).Country)

            If Not .ShipMethodRef Is Nothing AndAlso Not .ShipMethodRef.FullName Is Nothing Then
                hr.ShipMethod = .ShipMethodRef.FullName.GetValue
            End If
            If Not .Memo Is Nothing Then
                hr.Memo = .Memo.GetValue
            End If
            If Not .VendorMsg Is Nothing Then
                hr.Msg = .VendorMsg.GetValue
            End If
            If Not .IsToBePrinted Is Nothing Then
                hr.IsToBePrinted = .IsToBePrinted.GetValue
            End If
            ' A missing closed flag counts as open, so IsClosed is never left null.
            If Not .IsManuallyClosed Is Nothing Then
                hr.IsClosed = .IsManuallyClosed.GetValue
            Else
                hr.IsClosed = False
            End If

            ' Both totals start at zero here because every GetLine call adds to them. Running this
            ' twice on the same row without the reset would double them.
            hr.ItemCount = 0
            hr.TotalAmount = 0

            ' add custom fields here;
            Try
                ' The order-level custom field named "Other" goes into Other; any failure to read
                ' it leaves the field unchanged.
                hr.Other = GetCustomField(.DataExtRetList, "Other", Nothing)
            Catch ex As Exception
            End Try
            If Not .ORPurchaseOrderLineRetList Is Nothing Then
                Dim i As Integer
                For i = 0 To .ORPurchaseOrderLineRetList.Count - 1
                    ' Each entry in the line list holds either a plain line or a group line. The
                    ' overload chosen depends on which one is present.
                    If .ORPurchaseOrderLineRetList.GetAt(i).PurchaseOrderLineGroupRet Is Nothing Then
                        GetLine(hr, QBD, .ORPurchaseOrderLineRetList.GetAt(i).PurchaseOrderLineRet)
                    Else
                        GetLine(hr, QBD, .ORPurchaseOrderLineRetList.GetAt(i).PurchaseOrderLineGroupRet)
                    End If
                Next
            End If

        End With
    End Sub
    ''' <summary>
    ''' Handles a group line. When the "Group" item filter setting is True, the whole group becomes
    ''' one TxnLine keyed by the group's name. Otherwise each child line is handed to the plain-line
    ''' GetLine.
    ''' </summary>
    Private Sub GetLine(ByVal hr As QBData.TransactionRow, ByVal QBD As Verification.QBData, ByVal l As Interop.QBFC10.IPurchaseOrderLineGroupRet)
        ' GetProgKeyStr returns text such as "True" or "False", and VB converts it to Boolean for
        ' the If.
        If GetProgKeyStr("Group", "False", "ItemFilters") Then
            Dim tr As QBData.TxnLineRow = Nothing
            Dim itemname, item, unit, uomname As String
            itemname = String.Empty
            item = String.Empty
            uomname = String.Empty
            unit = String.Empty
            Dim conversion As Double = 1
            ' A group without a readable group reference becomes "Non-Scannable". Its row always
            ' gets zero quantities and the Fix status.
            Try
                itemname = l.ItemGroupRef.FullName.GetValue
                item = "Group"
            Catch ex As Exception
                item = "Non-Scannable"
            End Try
            ' The unit comes from the override unit set or the group's item-list entry. Any lookup
            ' failure falls back to "ea" with ratio 1.
            Try
                If Not l.OverrideUOMSetRef Is Nothing Then
                    uomname = l.OverrideUOMSetRef.FullName.GetValue
                Else
                    uomname = QBD.ItemList.FindByName(itemname).UOM
                End If
                With QBD.UOM.FindByListIDUnitName(uomname, l.UnitOfMeasure.GetValue)
                    unit = .Abbreviation
                    conversion = .Ratio
                End With
            Catch ex As Exception
                unit = "ea"
                conversion = 1
            End Try
            ' Looks for an existing line of the same order and name to merge into; single quotes
            ' are doubled for the Select filter. No match leaves tr as Nothing, so a new row is
            ' made.
            Try
                tr = CType(QBD.TxnLine.Select("TxnID = '" & hr.TxnID & "' And Name = '" & _
                            itemname.Replace("'", "''") & "'")(0), QBData.TxnLineRow)
            Catch ex As Exception

            End Try

            Dim pqty As Double
            ' A group with no quantity counts as one of its unit, expressed as conversion base
            ' units.
            If l.Quantity Is Nothing Then
                pqty = 1 * conversion
            Else
                pqty = l.Quantity.GetValue
            End If
            Dim Closed As Boolean
            Dim rqty As Double
            ' Closed and the received quantity come from the group's child lines.
            GetGroupClosedRecieved(Closed, rqty, l.PurchaseOrderLineRetList, pqty)
            If Not l.TotalAmount Is Nothing Then
                hr.TotalAmount += l.TotalAmount.GetValue
            End If
            ' Merging keeps ItemCount right by removing the row's old LineQty, recomputing it,
            ' then adding the new LineQty back.
            If Not tr Is Nothing AndAlso item <> "Non-Scannable" Then
                hr.ItemCount -= tr.LineQty
                ' When the existing row's ratio is not larger, the new amounts are divided by the
                ' existing ratio and the row keeps its unit. Example: existing ratio 1 with
                ' LineQty 10, plus pqty 24, gives LineQty 34.
                If tr.Conversion <= conversion Then
                    tr.LineQty += pqty / tr.Conversion
                    tr.PrevQty += rqty / tr.Conversion
                Else
                    ' When the existing ratio is larger, the row is rescaled to the new ratio.
                    ' Example: existing ratio 12 with LineQty 2, new ratio 1 and pqty 5, gives (2
                    ' × 12 + 5) / 1 = 29, and the row takes the new unit.
                    tr.LineQty = (tr.LineQty * tr.Conversion + pqty) / conversion
                    tr.PrevQty = (tr.PrevQty * tr.Conversion + rqty) / conversion
                    tr.Conversion = conversion
                    tr.Unit = unit
                End If
                hr.ItemCount += tr.LineQty
                ' A merged row stays closed only while every line merged into it is closed.
                tr.IsClosed = tr.IsClosed AndAlso Closed
                tr.RemQty = tr.LineQty - tr.PrevQty
            Else
                ' A new row is created either when no row matched or when the item is
                ' "Non-Scannable". Non-scannable groups are therefore never merged and each one
                ' gets its own row.
                tr = QBD.TxnLine.NewTxnLineRow
                tr.TxnID = hr.TxnID
                tr.IsClosed = Closed
                If itemname <> "" Then
                    tr.Name = itemname
                End If
                tr.Type = item
                If item = "Non-Scannable" Then
                    tr.Status = StatusType.Fix
                    tr.LineQty = 0
                    tr.PrevQty = 0
                    tr.ScanQty = 0
                    tr.RemQty = 0
                    tr.HasSerial = False
                    tr.HasLot = False
                    tr.Unit = unit
                    tr.Conversion = conversion
                Else
                    tr.HasSerial = GetItemSerial(QBD, itemname)
                    tr.HasLot = GetItemLot(QBD, itemname)
                    tr.LineQty = pqty / conversion
                    tr.PrevQty = rqty / conversion
                    tr.ScanQty = 0
                    tr.RemQty = tr.LineQty - tr.PrevQty
                    hr.ItemCount += tr.LineQty
                    tr.Unit = unit
                    tr.Conversion = conversion
                End If
                If Not l.Desc Is Nothing Then
                    tr.Description = l.Desc.GetValue
                End If
                ' Location and Barcode come from the custom-field names set under the CustomFields
                ' settings, with the item name passed for the item-level lookup. Failures leave
                ' these fields unset.
                Try
                    tr.Location = GetItemCustomField(l.DataExtRetList, QBD, itemname, GetProgKeyStr("Location", "", "CustomFields"), itemname)
                Catch ex As Exception
                End Try
                Try
                    tr.Barcode = GetItemCustomField(l.DataExtRetList, QBD, itemname, GetProgKeyStr("Barcode", "", "CustomFields"), itemname)
                Catch ex As Exception
                End Try
                Try
                    tr.Other1 = GetCustomField(l.DataExtRetList, "Other1", Nothing)
                Catch ex As Exception
                End Try
                Try
                    tr.Other2 = GetCustomField(l.DataExtRetList, "Other2", Nothing)
                Catch ex As Exception
                End Try

                QBD.TxnLine.AddTxnLineRow(tr)
            End If
        Else
            ' With grouping off, each child line is recorded as an ordinary item.
            Dim i As Integer
            For i = 0 To l.PurchaseOrderLineRetList.Count - 1
                GetLine(hr, QBD, l.PurchaseOrderLineRetList.GetAt(i))
            Next
        End If

    End Sub
    ''' <summary>
    ''' Derives a group's closed flag and received amount from its child lines. Closed ends up as
    ''' the value from the last child that carries a closed flag. Received is each child's received
    ''' quantity scaled by child quantity over group quantity, keeping the value with the largest
    ''' absolute size.
    ''' </summary>
    Private Sub GetGroupClosedRecieved(ByRef Closed As Boolean, ByRef Received As Double, ByVal Items As Interop.QBFC10.IPurchaseOrderLineRetList, ByVal qty As Double)
        Dim i As Integer
        Closed = False
        Received = 0
        For i = 0 To Items.Count - 1
            Dim con As Double
            With Items.GetAt(i)
                ' A child with no quantity is treated as quantity 1 for the ratio.
                If .Quantity Is Nothing Then
                    con = 1 / qty
                Else
                    con = .Quantity.GetValue / qty
                End If

                If Not .IsManuallyClosed Is Nothing Then
                    Closed = .IsManuallyClosed.GetValue
                End If

                If Not .ReceivedQuantity Is Nothing AndAlso Math.Abs(Received) < Math.Abs(.ReceivedQuantity.GetValue * con) Then
                    Received = .ReceivedQuantity.GetValue * con
                End If

            End With
        Next
    End Sub
    ''' <summary>
    ''' Handles a plain line. It looks up the item's type and unit in QBD.ItemList and QBD.UOM, then
    ''' merges into an existing TxnLine for the same order and item name or adds a new one. It also
    ''' adds the line amount to the header's TotalAmount.
    ''' </summary>
    Private Sub GetLine(ByVal hr As QBData.TransactionRow, ByVal QBD As Verification.QBData, ByVal l As Interop.QBFC10.IPurchaseOrderLineRet)
        Dim tr As QBData.TxnLineRow = Nothing
        Dim itemname As String = String.Empty
        Dim item As String
        Dim unit As String = String.Empty
        Dim uomname As String = String.Empty
        Dim conversion As Double = 1

        ' Any failure in the outer lookup, such as a missing item reference or an item absent from
        ' ItemList, marks the line "Non-Scannable" with unit "ea". A failure only in the unit
        ' lookup keeps the item type and falls back to "ea" with ratio 1.
        Try
            itemname = l.ItemRef.FullName.GetValue
            With QBD.ItemList.FindByName(itemname)
                item = .Type
                Try
                    If Not l.OverrideUOMSetRef Is Nothing Then
                        uomname = l.OverrideUOMSetRef.FullName.GetValue
                    Else
                        uomname = .UOM
                    End If
                    With QBD.UOM.FindByListIDUnitName(uomname, l.UnitOfMeasure.GetValue)
                        unit = .Abbreviation
                        conversion = .Ratio
                    End With
                Catch ex As Exception
                    unit = "ea"
                    conversion = 1
                End Try
            End With
        Catch ex As Exception
            item = "Non-Scannable"
            unit = "ea"
            conversion = 1
        End Try

        Try
            tr = CType(QBD.TxnLine.Select("TxnID = '" & hr.TxnID & "' And Name = '" & _
                        itemname.Replace("'", "''") & "'")(0), QBData.TxnLineRow)
        Catch ex As Exception

        End Try
        ' I've got to check for a line with txnid and item,
        ' each of which is unique so far in testing seems that I should only get one line 
        If Not l.Amount Is Nothing Then
            hr.TotalAmount += l.Amount.GetValue
        End If
        ' Non-scannable lines never merge, so each one becomes its own row even when the name
        ' repeats.
        If Not tr Is Nothing AndAlso item <> "Non-Scannable" Then
            ' In a merge, a line without a closed flag reopens the row; otherwise the row stays
            ' closed only if both it and this line are closed.
            If l.IsManuallyClosed Is Nothing Then
                tr.IsClosed = False
            Else
                tr.IsClosed = tr.IsClosed AndAlso l.IsManuallyClosed.GetValue
            End If
            ' When the existing ratio is not larger, the row keeps its unit and this line's
            ' amounts are added in that unit. Example: existing ratio 1, Quantity 6 → LineQty += 6
            ' and ItemCount += 6.
            If tr.Conversion <= conversion Then
                If l.Quantity Is Nothing Then
                    tr.LineQty += (1 * conversion) / tr.Conversion
                    hr.ItemCount += (1 * conversion) / tr.Conversion
                Else
                    tr.LineQty += (l.Quantity.GetValue / tr.Conversion)
                    hr.ItemCount += (l.Quantity.GetValue / tr.Conversion)
                End If
                If Not l.ReceivedQuantity Is Nothing Then
                    tr.PrevQty += (l.ReceivedQuantity.GetValue / tr.Conversion)
                End If
            Else
                'subtract the current qty/conversion
                hr.ItemCount -= tr.LineQty
                ' qty = qty * cur / n
                ' prev = prev * cur / n
                tr.LineQty = tr.LineQty * tr.Conversion / conversion
                ' add 1 * n
                If l.Quantity Is Nothing Then
                    ' A missing quantity adds one unit at the new ratio.
                    tr.LineQty += 1
                Else
                    tr.LineQty += l.Quantity.GetValue / conversion
                End If
                ' The received amount is rescaled by the same factor as LineQty, so the two stay
                ' in the same unit before RemQty is worked out.
                tr.PrevQty = tr.PrevQty * tr.Conversion / conversion
                If Not l.ReceivedQuantity Is Nothing Then
                    tr.PrevQty += l.ReceivedQuantity.GetValue / conversion
                End If
                ' ItemCount had the old LineQty removed above, so adding the rescaled total back
                ' keeps it equal to the sum of the rows.
                hr.ItemCount += tr.LineQty
                tr.Conversion = conversion
                tr.Unit = unit
            End If
            ' Remaining is always recomputed from the merged totals, and it can go negative when
            ' more was received than ordered.
            tr.RemQty = tr.LineQty - tr.PrevQty
        Else
            ' A new row starts with a scanned quantity of zero. Quantities are stored in the
            ' line's unit, for example Quantity 24 at ratio 12 → LineQty 2.
            tr = QBD.TxnLine.NewTxnLineRow
            tr.TxnID = hr.TxnID
            If l.IsManuallyClosed Is Nothing Then
                tr.IsClosed = False
            Else
                tr.IsClosed = l.IsManuallyClosed.GetValue
            End If
            If itemname <> "" Then
                tr.Name = itemname
            End If
            tr.Type = item
            If item = "Non-Scannable" Then
                tr.Status = StatusType.Fix
                tr.LineQty = 0
                tr.PrevQty = 0
                tr.ScanQty = 0
                tr.RemQty = 0
                tr.HasSerial = False
                tr.HasLot = False
                tr.Unit = unit
                tr.Conversion = conversion
            Else
                tr.HasSerial = GetItemSerial(QBD, itemname)
                tr.HasLot = GetItemLot(QBD, itemname)
                ' A missing quantity is taken as one unit, and ItemCount rises by the same amount
                ' as LineQty.
                If l.Quantity Is Nothing Then
                    tr.LineQty = 1
                    hr.ItemCount += 1
                Else
                    tr.LineQty = l.Quantity.GetValue / conversion
                    hr.ItemCount += (l.Quantity.GetValue / conversion)
                End If
                If l.ReceivedQuantity Is Nothing Then
                    tr.PrevQty = 0
                Else
                    tr.PrevQty = l.ReceivedQuantity.GetValue / conversion
                End If
                tr.ScanQty = 0
                tr.RemQty = tr.LineQty - tr.PrevQty
                tr.Unit = unit
                tr.Conversion = conversion
            End If
            If Not l.Desc Is Nothing Then
                tr.Description = l.Desc.GetValue
            End If
            Try
                tr.Location = GetItemCustomField(l.DataExtRetList, QBD, itemname, GetProgKeyStr("Location", "", "CustomFields"), itemname)
            Catch ex As Exception
            End Try
            Try
                tr.Barcode = GetItemCustomField(l.DataExtRetList, QBD, itemname, GetProgKeyStr("Barcode", "", "CustomFields"), itemname)
            Catch ex As Exception
            End Try
            Try
                tr.Other1 = GetCustomField(l.DataExtRetList, "Other1", Nothing)
            Catch ex As Exception
            End Try
            Try
                tr.Other2 = GetCustomField(l.DataExtRetList, "Other2", Nothing)
            Catch ex As Exception
            End Try

            QBD.TxnLine.AddTxnLineRow(tr)
        End If
    End Sub

    ''' <summary>
    ''' Creating item receipts is offered only for XML major version 4 and up.
    ''' </summary>
    Public Overrides Function IsCreateNewTxn(ByVal major As Byte, ByVal minor As Byte) As Boolean
        Return major >= 4
    End Function
    Public Overrides ReadOnly Property NewTxnName() As String
        Get
            Return "Item Receipt"
        End Get
    End Property


    ''' <summary>
    ''' Turns every selected Update row into item receipts, one per run of rows with the same
    ''' scanner (Who) and order. Sent rows are deleted. ItemRecieptException failures are gathered
    ''' into one message shown at the end; other exceptions are not caught here.
    ''' </summary>
    Protected Overrides Sub CreateNewTxn(ByRef QBD As Verification.QBData)
        Show()
        Dim errs As New StringBuilder
        Text = "Sending Item Receipts"
        ' The sort by Who then TxnID makes equal pairs contiguous, which the run detection below
        ' depends on.
        Dim rows As Verification.QBData.UpdateRow() = CType(QBD.Update.Select("Selected = true", "Who, TxnID, _Item"), Verification.QBData.UpdateRow())
        If rows.Length > 0 Then
            Dim st, i As Integer
            Dim curwho As String
            Dim curpo As String

            st = 0
            ' st marks the first row of the current run, and curwho and curpo hold its key.
            curwho = GetWho(rows(st))
            curpo = rows(st).TxnID
            For i = 1 To rows.Length - 1
                ' A key change closes the run st..i-1. Its receipt is sent and its rows deleted
                ' before the new run starts at i.
                If curwho <> GetWho(rows(i)) Or curpo <> rows(i).TxnID Then
                    Try
                        ' MakeItemReceipt is evaluated before SendItemReceipt runs, so
                        ' m_lastvendor already holds this order's vendor when it is checked.
                        SendItemReceipt(QBD, MakeItemReceipt(QBD, rows, st, i - 1), GetVendor(rows(st)), curwho, rows(st).RefN, rows(st).TxnID, errs)

                        For j As Integer = st To i - 1
                            rows(j).Delete()
                        Next
                    Catch ex As ItemRecieptException
                        errs.Append(ex.Message)
                        errs.Append(vbNewLine)
                        ' A missing-vendor failure can also raise a to-do when the TaxErrorToDo
                        ' setting under Update is True, which it is by default.
                        If ex.Type = ItemRecieptException.IRExeceptionType.Vendor AndAlso GetProgKeyStr("TaxErrorToDo", "True", "Update") Then
                            SendToDo("Add vendor to purchase order # " & rows(st).RefN & " so it may be used to create an item receipt.", QBD)
                        End If
                    End Try
                    st = i
                    curwho = GetWho(rows(st))
                    curpo = rows(st).TxnID
                End If
            Next
            Try
                ' Sends the last run. After the loop i equals rows.Length, so i - 1 is the final
                ' index. With one row the loop body never runs and i stays 1, which makes the
                ' range 0..0.
                SendItemReceipt(QBD, MakeItemReceipt(QBD, rows, st, i - 1), GetVendor(rows(st)), curwho, rows(st).RefN, rows(st).TxnID, errs)
                For j As Integer = st To i - 1
                    rows(j).Delete()
                Next
            Catch ex As ItemRecieptException
                errs.Append(ex.Message)
                errs.Append(vbNewLine)
                If ex.Type = ItemRecieptException.IRExeceptionType.Vendor AndAlso GetProgKeyStr("TaxErrorToDo", "True", "Update") Then
                    SendToDo("Add vendor to purchase order # " & rows(st).RefN & " so it may be used to create an item receipt.", QBD)
                End If
            End Try
        End If
        Hide()
        If errs.Length > 0 Then
            MsgBox(errs.ToString, MsgBoxStyle.Information)
        End If
    End Sub
    ''' <summary>
    ''' Reads Who from the row and returns an empty string when reading it throws, such as on a null
    ''' column in the typed row.
    ''' </summary>
    Private Function GetWho(ByVal r As QBData.UpdateRow) As String
        Dim tmpstr As String
        Try
            tmpstr = r.Who
        Catch ex As Exception
            tmpstr = ""
        End Try
        Return tmpstr
    End Function

    ''' <summary>
    ''' Same pattern for the vendor name in Entity.
    ''' </summary>
    Private Function GetVendor(ByVal r As QBData.UpdateRow) As String
        Dim tmpstr As String
        Try
            tmpstr = r.Entity
        Catch ex As Exception
            tmpstr = ""
        End Try
        Return tmpstr
    End Function

    ''' <summary>
    ''' Builds the receipt lines for update rows st..sp. It re-reads the order by TxnID and records
    ''' its vendor in m_lastvendor. Each order line becomes an IRLine holding its open quantity, and
    ''' the scanned quantities are then spread across those lines. Returns Nothing when no lines
    ''' remain.
    ''' </summary>
    Private Function MakeItemReceipt(ByVal qbd As Verification.QBData, ByVal rows As Verification.QBData.UpdateRow(), ByVal st As Integer, ByVal sp As Integer) As ItemReceiptData.IRLineDataTable
        Text = "Getting PO#: " & rows(st).RefN

        Dim IRD As New ItemReceiptData.IRLineDataTable
        Dim i As Integer = 0
        Dim pQty As Double
        Dim msgSetReq As Interop.QBFC10.IMsgSetRequest = sess.CreateMsgSetRequest(qbd.QBFileInfo(0).Country, _
                                                                                  qbd.QBFileInfo(0).XmlMajor, qbd.QBFileInfo(0).XmlMinor)

        'Check to see that this item wasn't deleted, could have been deleted since start of verification

        With msgSetReq.AppendPurchaseOrderQueryRq
            .OwnerIDList.Add(0)
            .IncludeLineItems.SetValue(True)
            .ORTxnQuery.TxnIDList.Add(rows(st).TxnID)
        End With

        Dim msgSetRes As Interop.QBFC10.IMsgSetResponse = sess.DoRequests(msgSetReq)


        ' Cleared first so a failed query never leaves the previous order's vendor behind for
        ' SendItemReceipt.
        m_lastvendor = String.Empty
        If msgSetRes.ResponseList.GetAt(0).StatusCode = 0 Then ' no error
            Dim poRet As Interop.QBFC10.IPurchaseOrderRet = msgSetRes.ResponseList.GetAt(0).Detail.GetAt(0)
            If poRet.VendorRef Is Nothing OrElse poRet.VendorRef.ListID Is Nothing Then
                m_lastvendor = String.Empty
            Else
                m_lastvendor = poRet.VendorRef.ListID.GetValue
            End If
            ' An order with no lines gives an upper bound of -1, so the loop is skipped instead of
            ' reading a null list.
            For i = 0 To If(poRet.ORPurchaseOrderLineRetList Is Nothing, 0, poRet.ORPurchaseOrderLineRetList.Count) - 1
                With poRet.ORPurchaseOrderLineRetList.GetAt(i)
                    If .PurchaseOrderLineGroupRet Is Nothing Then
                        GetLine(IRD, rows(st).TxnID, .PurchaseOrderLineRet)

                    Else
                        With .PurchaseOrderLineGroupRet
                            Dim j As Integer
                            For j = 0 To .PurchaseOrderLineRetList.Count - 1
                                ' A group without a quantity counts as 1.
                                Try
                                    pQty = .Quantity.GetValue
                                Catch ex As Exception
                                    pQty = 1
                                End Try

                                ' Group children carry the group name and, only when grouping is
                                ' on, the group quantity; that quantity becomes the line's
                                ' per-group multiplier in the IRD GetLine. With grouping off, 0
                                ' gives a multiplier of 1.
                                GetLine(IRD, rows(st).TxnID, .PurchaseOrderLineRetList.GetAt(j), .ItemGroupRef.FullName.GetValue, If(CBool(GetProgKeyStr("Group", "False", "ItemFilters")), pQty, 0))
                            Next
                        End With
                    End If
                End With
            Next

        ElseIf msgSetRes.ResponseList.GetAt(0).StatusCode <> 1 Then
            ' Status 1 throws nothing, so the IRD stays empty. Every scanned quantity then goes
            ' onto overflow lines that are not linked to the order.
            Throw New ItemRecieptException(ItemRecieptException.IRExeceptionType.Create, "Could Not Create Item Receipt:" & vbNewLine & msgSetRes.ResponseList.GetAt(0).StatusMessage)
        End If

        Text = "Creating Item Receipt For PO#: " & rows(st).RefN

        Dim i1 As Integer
        ' With grouping on, scans can match a group name as well as an item name.
        If GetProgKeyStr("Group", "False", "ItemFilters") Then
            For i1 = st To sp
                AddToIRItemsWithGroups(IRD, New UpdateLine(rows(i1), qbd, ""))
            Next
        Else
            For i1 = st To sp
                AddToIRItems(IRD, New UpdateLine(rows(i1), qbd, ""))
            Next
        End If

        ' Drops lines whose quantity is zero or less while also being above QtyRem. AcceptChanges
        ' then removes them from the table.
        For i = 0 To IRD.Rows.Count - 1
            Dim r As ItemReceiptData.IRLineRow = CType(IRD.Rows(i), ItemReceiptData.IRLineRow)
            If r.Qty <= 0 AndAlso r.Qty > r.QtyRem Then
                r.Delete()
            End If
        Next
        ' An empty table returns Nothing, and SendItemReceipt turns that into a Create error.
        If IRD.Rows.Count = 0 Then Return Nothing
        IRD.AcceptChanges()
        Return IRD
    End Function
    ''' <summary>
    ''' If the scanned name matches group lines, the quantity is spread across the group's items.
    ''' Otherwise it goes only to lines of that item outside any group. A name matching neither adds
    ''' nothing, not even an overflow line.
    ''' </summary>
    Private Sub AddToIRItemsWithGroups(ByVal ird As ItemReceiptData.IRLineDataTable, ByVal u As UpdateLine)
        Dim irgroups() As ItemReceiptData.IRLineRow = CType(ird.Select("GroupName = '" & u.ItemFixed & "'", "ItemName, Order"), ItemReceiptData.IRLineRow())
        If irgroups.Length <> 0 Then
            AddToIRGroups(ird, irgroups, u)
        Else
            ' The name is placed in the filter as it comes from ItemFixed.
            Dim irlines() As ItemReceiptData.IRLineRow = CType(ird.Select("ItemName = '" & u.ItemFixed & "' AND GroupName = ''", "Order"), ItemReceiptData.IRLineRow())
            If irlines.Length <> 0 Then
                AddToIRItems(ird, irlines, u)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Without grouping, all lines of the item are candidates in their original Order, and anything
    ''' left over becomes an overflow line.
    ''' </summary>
    Private Sub AddToIRItems(ByVal ird As ItemReceiptData.IRLineDataTable, ByVal u As UpdateLine)
        Dim irlines() As ItemReceiptData.IRLineRow = CType(ird.Select("ItemName = '" & u.ItemFixed & "'", "Order"), ItemReceiptData.IRLineRow())
        AddToIRItems(ird, irlines, u)
    End Sub
    ''' <summary>
    ''' The group's lines arrive sorted by ItemName, so each run with the same name is one component
    ''' item. Each run receives its own UpdateLine built from u and that item name.
    ''' </summary>
    Private Sub AddToIRGroups(ByVal ird As ItemReceiptData.IRLineDataTable, ByVal irlines() As ItemReceiptData.IRLineRow, ByVal u As UpdateLine)
        Dim cur As String = irlines(0).ItemName
        Dim lastst As Integer = 0
        Dim i As Integer
        For i = 1 To irlines.Length - 1
            If cur <> irlines(i).ItemName Then
                AddToIRItems(ird, irlines, lastst, i - 1, New UpdateLine(u, cur))
                lastst = i
                cur = irlines(i).ItemName
            End If
        Next
        ' After the loop i equals irlines.Length, so this call covers the last run from lastst
        ' through the end.
        AddToIRItems(ird, irlines, lastst, i - 1, New UpdateLine(u, cur))
    End Sub
    Private Sub AddToIRItems(ByVal ird As ItemReceiptData.IRLineDataTable, ByVal irlines() As ItemReceiptData.IRLineRow, ByVal u As UpdateLine)
        AddToIRItems(ird, irlines, 0, irlines.Length - 1, u)
    End Sub
    ''' <summary>
    ''' Fills lines srt..stp in turn until the scanned quantity is used up. A quantity left over
    ''' after the last line becomes an extra row with QtyRem -1 and no TxnID or TxnLineID, so it is
    ''' sent unlinked and reported by SendItemReceipt.
    ''' </summary>
    Private Sub AddToIRItems(ByVal ird As ItemReceiptData.IRLineDataTable, ByVal irlines() As ItemReceiptData.IRLineRow, ByVal srt As Integer, ByVal stp As Integer, ByVal u As UpdateLine)
        Dim i As Integer
        For i = srt To stp
            u = AddToIRItem(irlines(i), u)
            ' Stopping here is the normal path; reaching the end of the loop means every candidate
            ' line was full.
            If u.Qty <= 0 Then Exit Sub
        Next
        ' if we get to the end without returning then we got a problem;
        ' don't have enough room in PO so that we can still scan items;
        ' add them in anyway
        ird.AddIRLineRow("", "", -1, u.Qty, 1, u.ItemName, u.Group, ird.Rows.Count, u.GetLIStr(""))
    End Sub
    ''' <summary>
    ''' Puts as much of u.Qty as fits into one line and returns u with the rest. The scan quantity
    ''' is multiplied by GrpMul to get line units. QtyRem -1 marks a line with no limit.
    ''' </summary>
    Private Function AddToIRItem(ByVal r As ItemReceiptData.IRLineRow, ByVal u As UpdateLine) As UpdateLine
        Dim amtwr As Double
        amtwr = FixFloat(u.Qty * r.GrpMul)
        ' The fit test is strict, so an amount that lands exactly on QtyRem goes to the else
        ' branch. There amtwr becomes 0 and u.Qty is set to 0.
        If r.Qty + amtwr < r.QtyRem Or r.QtyRem = -1 Then
            r.Qty += amtwr
            u.Qty = 0
            r.SLN = u.GetLIStr(r.SLN)
        Else
            ' Example: GrpMul 3, QtyRem 10, Qty 4, u.Qty 3 gives amtwr 9. Since 13 is not under
            ' 10, 6 units are used, amtwr becomes 3, u.Qty becomes 1, and the line is filled to
            ' 10.
            amtwr = amtwr - (r.QtyRem - r.Qty)
            ' With GrpMul 0, u.Qty is left as it is and the caller moves on to the next line.
            If r.GrpMul <> 0 Then
                r.SLN = u.GetLIStr((r.QtyRem - r.Qty) / r.GrpMul, r.SLN)
                u.Qty = amtwr / r.GrpMul
            End If
            r.Qty = r.QtyRem
        End If

        Return u
    End Function

    ''' <summary>
    ''' Adds one IRLine for a PO line. QtyRem is the ordered quantity minus what was received, never
    ''' below 0. Qty starts at 0, and the multiplier is line quantity over group quantity, or 1.
    ''' </summary>
    Private Sub GetLine(ByVal ird As ItemReceiptData.IRLineDataTable, ByVal txnid As String, ByVal line As Interop.QBFC10.IPurchaseOrderLineRet, Optional ByVal gname As String = "", Optional ByVal gqty As Double = 0)
        Dim Qty As Double
        If line.Quantity Is Nothing Then
            Qty = 1
        Else
            Qty = line.Quantity.GetValue
        End If
        If gqty <> 0 Then
            gqty = FixFloat(Qty / gqty)
        Else
            gqty = 1
        End If

        If Not line.ReceivedQuantity Is Nothing Then
            Qty = Qty - line.ReceivedQuantity.GetValue
        End If

        If Qty < 0 Then Qty = 0

        ' Lines with no item reference, such as description-only lines, give no IRLine and cannot
        ' take scans.
        If Not line.ItemRef Is Nothing AndAlso Not line.ItemRef.FullName Is Nothing Then
            ird.AddIRLineRow(txnid, line.TxnLineID.GetValue, Qty, 0, gqty, line.ItemRef.FullName.GetValue, gname, ird.Rows.Count, String.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Sends one item receipt built from IRD and reports lines not tied to the order in errs. Any
    ''' failure is thrown as an ItemRecieptException tagged Create, Vendor or Send, which
    ''' CreateNewTxn catches.
    ''' </summary>
    Private Sub SendItemReceipt(ByVal qbd As Verification.QBData, ByVal IRD As ItemReceiptData.IRLineDataTable, ByVal vendor As String, ByVal who As String, ByVal Po As String, ByVal txnid As String, ByRef errs As StringBuilder)
        If IRD Is Nothing Then
            Throw New ItemRecieptException(ItemRecieptException.IRExeceptionType.Create, "Could Not Create Item Receipt")
        ElseIf String.IsNullOrEmpty(m_lastvendor) AndAlso String.IsNullOrEmpty(vendor) Then
            Throw New ItemRecieptException(ItemRecieptException.IRExeceptionType.Vendor, "PO #" & Po & " Has No Vendor.")
        End If
        Dim msgSetReq As Interop.QBFC10.IMsgSetRequest = sess.CreateMsgSetRequest(qbd.QBFileInfo(0).Country, _
                                                                                  qbd.QBFileInfo(0).XmlMajor, qbd.QBFileInfo(0).XmlMinor)
        Dim irl As ItemReceiptData.IRLineRow

        ' The memo names the program and, when known, the scanner.
        Dim memo As String = "Created By " & ProgramName
        If who <> "" Then
            memo = memo & " Scan By: " & who
        End If


        With msgSetReq.AppendItemReceiptAddRq
            ' The ListID read from the order is used when present, and the vendor name from the
            ' update row otherwise.
            If Not String.IsNullOrEmpty(m_lastvendor) Then
                .VendorRef.ListID.SetValue(m_lastvendor)
            Else
                .VendorRef.FullName.SetValue(vendor)
            End If

            .TxnDate.SetValue(Now)
            .Memo.SetValue(memo)

            ' Only lines with a positive quantity are sent, in their original Order.
            For Each irl In IRD.Select("", "Order")
                If irl.Qty > 0 Then
                    With .ORItemLineAddList.Append.ItemLineAdd
                        ' Lines built from the order link back to their PO line. Overflow lines
                        ' have no TxnLineID and are added by item name instead.
                        If irl.TxnLineID <> "" Then
                            .LinkToTxn.TxnID.SetValue(irl.TxnID)
                            .LinkToTxn.TxnLineID.SetValue(irl.TxnLineID)
                        Else : .ItemRef.FullName.SetValue(irl.ItemName)
                        End If
                        .Quantity.SetValue(irl.Qty)
                    End With
                    ' Non-empty SLN text from UpdateLine is sent after its item line as extra
                    ' description-only lines.
                    If String.IsNullOrEmpty(irl.SLN) Then Continue For
                    Dim tmpstr As String = irl.SLN

                    ' Long text is split into 4095-character pieces, each on its own description
                    ' line. Example: 9000 characters become lines of 4095, 4095 and 810.
                    While tmpstr.Length > 4095
                        With .ORItemLineAddList.Append.ItemLineAdd
                            .Desc.SetValue(tmpstr.Substring(0, 4095))
                        End With
                        tmpstr = tmpstr.Substring(4095)
                    End While
                    With .ORItemLineAddList.Append.ItemLineAdd
                        .Desc.SetValue(tmpstr)
                    End With
                End If
            Next

            If qbd.QBFileInfo(0).XmlMajor >= 4 Then
                .IncludeRetElementList.Add("TxnID")
            End If

        End With

        Text = "Sending Item Receipt For PO#: " & Po
        Dim msgSetRes As Interop.QBFC10.IMsgSetResponse = sess.DoRequests(msgSetReq)
        ' Any non-zero status fails the whole receipt, so no rows are deleted for it.
        If msgSetRes.ResponseList.GetAt(0).StatusCode <> 0 Then
            Throw New ItemRecieptException(ItemRecieptException.IRExeceptionType.Send, "Could Not Send Item Receipt for PO #" & Po & ":" & vbNewLine & msgSetRes.ResponseList.GetAt(0).StatusMessage)
        End If
        Dim nh As Boolean = True
        ' Lists every overflow line once the receipt has been accepted, under a single heading per
        ' receipt.
        For Each irl In IRD.Select("TxnLineID = ''", "Order")
            If irl.TxnLineID = "" Then
                If nh Then
                    nh = False
                    errs.Append("An item receipt line not connected to the PO#: ")
                    errs.Append(Po)
                    errs.Append(" for the items that are over count:")
                    errs.Append(vbNewLine)
                End If
                errs.Append("Item: ")
                errs.Append(irl.ItemName)
                If GetProgKeyStr("Group", "False", "ItemFilters") AndAlso Not irl.IsGroupNameNull AndAlso irl.GroupName <> "" Then
                    errs.Append(" From Group: ")
                    errs.Append(irl.GroupName)
                End If
                errs.Append(" ")
                errs.Append(irl.Qty)
                errs.Append(vbNewLine)
                ' The negated quantity is passed to AddScanDataLine for the order, matching the
                ' message that these scan quantities were removed.
                AddScanDataLine(qbd, txnid, irl.ItemName, -(irl.Qty), 1)
            End If
        Next irl
        If Not nh Then
            errs.Append("These scans qtys for these items where removed.")
            errs.Append(vbNewLine)
        End If
    End Sub

    ''' <summary>
    ''' The help keys come from a resource embedded in the running assembly; the stream is null if
    ''' no resource has that name.
    ''' </summary>
    Protected Overrides ReadOnly Property HelpDataFile() As System.IO.Stream
        Get
            Return Assembly.GetExecutingAssembly.GetManifestResourceStream("Purchase_Order_Verification.VerificationHelpKeys.txt")
        End Get
    End Property

    Protected Overrides ReadOnly Property HelpFileName() As String
        Get
            Return "MASTER POV v2 Manual 2006.chm"
        End Get
    End Property

    Public Overrides ReadOnly Property HasPackingSlip() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Handles query status 500. It takes the text between the first and second double quotes of
    ''' the status message as a TxnID and flags every LineDetailData row with that ID as deleted.
    ''' Returns True so the caller rebuilds its query without that order.
    ''' </summary>
    Private Function TxnDeleted(ByVal res As Interop.QBFC10.IResponse, ByVal qbd As Verification.QBData) As Boolean
        If res.StatusCode = 500 Then
            Dim tmp() As String = res.StatusMessage.Split(New Char() {""""c})
            Dim id As String = tmp(1)
            For Each r As QBData.LineDetailDataRow In qbd.LineDetailData.Select("TxnID = '" & id & "'")
                Me.Text = "Updating records for" & vbCrLf & "Purchase Order #" & r.RefN & vbCrLf & "deleted from QuickBooks"
                r.TxnDeleted = True
            Next
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Refreshes RefN, Entity and _Class on LineDetailData rows from their purchase orders. The
    ''' query is retried until no order in it is reported deleted, and each returned order then
    ''' updates all rows sharing its TxnID.
    ''' </summary>
    Protected Overrides Sub UpdateLineItemDetails(ByRef qbd As Verification.QBData, ByVal Rows() As QBData.LineDetailDataRow)
        Show()
        Text = "Updating Line Item Details"

        Dim st As Integer
        Dim msgSetReq As Interop.QBFC10.IMsgSetRequest
        Dim msgSetRes As Interop.QBFC10.IMsgSetResponse
        Dim lastid As String = ""
        ' Each pass builds a new request. Rows flagged by TxnDeleted in the previous pass are left
        ' out, so the loop ends once no listed order comes back with status 500.
        Do
            msgSetReq = sess.CreateMsgSetRequest(qbd.QBFileInfo(0).Country, _
                                                                qbd.QBFileInfo(0).XmlMajor, qbd.QBFileInfo(0).XmlMinor)
            With msgSetReq.AppendPurchaseOrderQueryRq
                For st = 0 To Rows.Length - 1
                    ' Only repeated TxnIDs in consecutive rows are collapsed, so Rows is expected
                    ' to be grouped by TxnID to avoid duplicate IDs.
                    If lastid <> Rows(st).TxnID AndAlso Not Rows(st).TxnDeleted Then
                        lastid = Rows(st).TxnID
                        .ORTxnQuery.TxnIDList.Add(lastid)
                    End If
                Next
                If qbd.QBFileInfo(0).XmlMajor >= 4 Then
                    .IncludeRetElementList.Add("TxnID")
                    .IncludeRetElementList.Add("RefNumber")
                    .IncludeRetElementList.Add("ClassRef")
                    .IncludeRetElementList.Add("VendorRef")
                End If
            End With
            msgSetRes = sess.DoRequests(msgSetReq)
        Loop While TxnDeleted(msgSetRes.ResponseList.GetAt(0), qbd)
        Text = "Updating Line Item Details"
        ' Status 1 leaves the rows untouched and still reaches Hide at the end.
        If msgSetRes.ResponseList.GetAt(0).StatusCode <> 0 Then ' error
            If msgSetRes.ResponseList.GetAt(0).StatusCode <> 1 Then ' != no records error
                Hide()
                MsgBox("Error Getting Purchase Orders:" & vbNewLine & msgSetRes.ResponseList.GetAt(0).StatusMessage, MsgBoxStyle.Critical, base.ProgramName)

                Exit Sub
            End If
        Else
            Dim rets As Interop.QBFC10.IPurchaseOrderRetList
            rets = CType(msgSetRes.ResponseList.GetAt(0).Detail, Interop.QBFC10.IPurchaseOrderRetList)

            For st = 0 To rets.Count - 1
                Dim ret As Interop.QBFC10.IPurchaseOrderRet = rets.GetAt(st)
                ' The Rows parameter is reused for the matching rows of each returned order.
                Rows = CType(qbd.LineDetailData.Select("TxnID = '" & ret.TxnID.GetValue & "'"), QBData.LineDetailDataRow())
                Dim i As Integer
                For i = 0 To Rows.Length - 1
                    ' A missing reference number, vendor or class on the order clears that field
                    ' to an empty string.
                    Try
                        Rows(i).RefN = ret.RefNumber.GetValue
                    Catch ex As Exception
                        Rows(i).RefN = ""
                    End Try
                    Try
                        Rows(i).Entity = ret.VendorRef.FullName.GetValue
                    Catch ex As Exception
                        Rows(i).Entity = ""
                    End Try
                    Try
                        Rows(i)._Class = ret.ClassRef.FullName.GetValue
                    Catch ex As Exception
                        Rows(i)._Class = ""
                    End Try
                Next
            Next
        End If
        Hide()
    End Sub

    Public Overrides ReadOnly Property TxnPopupType() As String
        Get
            ' The enum value is converted to its numeric text for the base class.
            Return CType(Interop.QBFC10.ENTxnDisplayModTxnType.tdmttPurchaseOrder, String)
        End Get
    End Property

    ''' <summary>
    ''' Exception raised while building or sending an item receipt. Its Type tells CreateNewTxn
    ''' whether a missing vendor caused it, which decides whether a to-do is sent.
    ''' </summary>
    Public Class ItemRecieptException
        Inherits Exception
        Public Enum IRExeceptionType As Byte
            Create
            Vendor
            Send
        End Enum
        Private m_type As IRExeceptionType
        Public ReadOnly Property Type() As IRExeceptionType
            Get
                Return m_type
            End Get
        End Property
        ''' <summary>
        ''' Stores the failure kind alongside the message that CreateNewTxn appends to its error
        ''' list.
        ''' </summary>
        Public Sub New(ByVal type As IRExeceptionType, ByVal msg As String)
            MyBase.New(msg)
            m_type = type
        End Sub
    End Class
End Class
