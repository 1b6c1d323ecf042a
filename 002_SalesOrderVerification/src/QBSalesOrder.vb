#Region "Imports"

Imports System.Collections.Generic
Imports System.Text

Imports Verification
Imports Verification.Globals
Imports Verification.QBData

Imports InvoiceData

Imports Interop.QBFC10

#End Region

Public Class QBSalesOrder
    Inherits QBAccountBase.QBBaseClass

#Region "Base Definitions"
#Region "Account-Specific"
    Public Overrides ReadOnly Property TxnType() As Integer
        Get
            Return 2
        End Get
    End Property
    Public Overrides ReadOnly Property TxnLong() As String
        Get
            Return "Sales Order"
        End Get
    End Property
    Public Overrides ReadOnly Property TxnShort() As String
        Get
            Return "SO"
        End Get
    End Property
    ''' <summary>
    ''' Caption for the transaction's date column; ParseSalesOrderDetail fills DDate from the sales
    ''' order's ShipDate, which matches this label.
    ''' </summary>
    Public Overrides ReadOnly Property [Date]() As String
        Get
            Return "Ship Date"
        End Get
    End Property
    Public Overrides ReadOnly Property Entity() As String
        Get
            Return "Customer"
        End Get
    End Property
    Public Overrides ReadOnly Property Address1() As String
        Get
            Return "Billing"
        End Get
    End Property
    Public Overrides ReadOnly Property Address2() As String
        Get
            Return "Shipping"
        End Get
    End Property
    Public Overrides ReadOnly Property CompletedInFull() As String
        Get
            Return "Filled"
        End Get
    End Property
    Public Overrides ReadOnly Property Completed() As String
        Get
            Return "Filled"
        End Get
    End Property
    Public Overrides ReadOnly Property ShowClosed() As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property ProgramName() As String
        Get
            Return "SmartScan Sales Order Verification"
        End Get
    End Property
    ''' <summary>
    ''' ParseSalesOrderDetail fills Txn.PON from the sales order's PONumber, so the purchase order
    ''' number column has data to show.
    ''' </summary>
    Public Overrides ReadOnly Property HasPON() As Boolean
        Get
            Return True
        End Get
    End Property
#End Region

#Region "Functions To Overload"
    ''' <summary>
    ''' Both QueryTxns overloads go to the matching GetSalesOrders overload. Each one loads the
    ''' order headers, then fills the line detail for every header row in the same call.
    ''' </summary>
    Protected Overrides Sub QueryTxns(ByVal FromDate As Date, ByVal ToDate As Date, ByRef QBD As QBData)
        GetSalesOrders(FromDate, ToDate, QBD)
    End Sub
    Protected Overrides Sub QueryTxns(ByVal FromRefN As String, ByVal ToRefN As String, ByRef QBD As QBData)
        GetSalesOrders(FromRefN, ToRefN, QBD)
    End Sub
#End Region
#End Region

#Region "Variables"
    ''' <summary>
    ''' Sales-tax ListIDs shared between MakeInvoice and SendInvoice. MakeInvoice clears both and
    ''' then copies them from one sales order. SendInvoice, called right after it for that same
    ''' order, puts them on the invoice. Nothing may change them between those two calls.
    ''' </summary>
    Dim ItemTaxCode As String
    Dim CustTaxCode As String
#End Region

#Region "Iniitalize"
    Public Sub New()
    End Sub
#End Region

#Region "Standard Form Functions"
#Region "Get Receives"
    ''' <summary>
    ''' Selects orders by their last-modified date, not by ship date. It stores only TxnID and RefN
    ''' per order in QBD.Transaction, then hands all Transaction rows to GetSalesOrderDetail. Status
    ''' 1 is the SDK's no-match code and is reported as an empty range. Any other nonzero status
    ''' shows the error text. In both failure cases the method still runs ZeroPad and
    ''' GetSalesOrderDetail over whatever rows Transaction already holds.
    ''' </summary>
    Private Sub GetSalesOrders(ByVal FromDate As Date, ByVal ToDate As Date, ByRef QBD As QBData)
        Dim i As Integer
        Dim msgsetRequest As IMsgSetRequest
        Dim msgSetResponse As IMsgSetResponse
        Dim iSalesOrderRetList As ISalesOrderRetList
        Dim Txn As TransactionRow

        'Initialize the message set request object
        Show()
        Me.Text = "Getting Sales Orders"
        ' The request is built from the country and qbXML version in the first QBFileInfo row.
        ' That row must be filled before any query in this class runs, or every request here
        ' fails.
        msgsetRequest = Sess.CreateMsgSetRequest(QBD.QBFileInfo(0).Country, QBD.QBFileInfo(0).XmlMajor, QBD.QBFileInfo(0).XmlMinor)

        With msgsetRequest.AppendSalesOrderQueryRq()
            .ORTxnNoAccountQuery.TxnFilterNoAccount.ORDateRangeFilter.ModifiedDateRangeFilter.FromModifiedDate.SetValue(FromDate, True)
            .ORTxnNoAccountQuery.TxnFilterNoAccount.ORDateRangeFilter.ModifiedDateRangeFilter.ToModifiedDate.SetValue(ToDate, True)
            ' The element list is only set for qbXML major version 4 and up. Below that no element
            ' list is sent and the response carries unfiltered records, which the loop below reads
            ' the same way.
            If QBD.QBFileInfo(0).XmlMajor >= 4 Then
                .IncludeRetElementList.Add("TxnID")
                .IncludeRetElementList.Add("RefNumber")
            End If
        End With

        msgSetResponse = Sess.DoRequests(msgsetRequest)
        If msgSetResponse.ResponseList.GetAt(0).StatusCode <> 0 Then
            If msgSetResponse.ResponseList.GetAt(0).StatusCode = 1 Then
                MsgBox("No Sales Orders Found In Date Range", MsgBoxStyle.Critical, Globals.base.ProgramName)
            Else
                Hide()
                MsgBox("Error Getting Sales Orders:" & vbCrLf & msgSetResponse.ResponseList.GetAt(0).StatusMessage, MsgBoxStyle.Critical, Globals.base.ProgramName)
            End If
        Else
            iSalesOrderRetList = msgSetResponse.ResponseList.GetAt(0).Detail
            For i = 0 To iSalesOrderRetList.Count - 1
                Txn = QBD.Transaction.NewTransactionRow

                With iSalesOrderRetList.GetAt(i)
                    Txn.TxnID = .TxnID.GetValue
                    ' RefNumber can be absent on an order. Storing an empty string keeps RefN
                    ' non-null, because later steps concatenate it into captions.
                    If .RefNumber IsNot Nothing Then Txn.RefN = .RefNumber.GetValue Else Txn.RefN = String.Empty
                End With

                QBD.Transaction.AddTransactionRow(Txn)
            Next i
        End If

        ZeroPad(QBD, "Transaction", "RefN")

        'fill txnline table
        GetSalesOrderDetail(QBD)

        Me.Hide()
    End Sub
    Private Sub GetSalesOrders(ByVal FromRefN As String, ByVal ToRefN As String, ByRef QBD As QBData)
        Dim i As Integer
        Dim msgsetRequest As IMsgSetRequest
        Dim msgSetResponse As IMsgSetResponse
        Dim iSalesOrderRetList As ISalesOrderRetList
        Dim Txn As TransactionRow

        'Initialize the message set request object
        Show()
        Me.Text = "Getting Sales Orders"
        msgsetRequest = Sess.CreateMsgSetRequest(QBD.QBFileInfo(0).Country, QBD.QBFileInfo(0).XmlMajor, QBD.QBFileInfo(0).XmlMinor)

        With msgsetRequest.AppendSalesOrderQueryRq()
            ' Filter choice: with both bounds set, e.g. "100" and "150", a RefNumber range is
            ' sent. With only one bound set, that single number is matched exactly through
            ' RefNumberList. With neither set, no filter is added and every sales order is
            ' returned.
            If Not String.IsNullOrEmpty(FromRefN) Then
                If Not String.IsNullOrEmpty(ToRefN) Then
                    .ORTxnNoAccountQuery.TxnFilterNoAccount.ORRefNumberFilter.RefNumberRangeFilter.FromRefNumber.SetValue(FromRefN)
                    .ORTxnNoAccountQuery.TxnFilterNoAccount.ORRefNumberFilter.RefNumberRangeFilter.ToRefNumber.SetValue(ToRefN)
                Else
                    .ORTxnNoAccountQuery.RefNumberList.Add(FromRefN)
                End If
            ElseIf Not String.IsNullOrEmpty(ToRefN) Then
                .ORTxnNoAccountQuery.RefNumberList.Add(ToRefN)
            End If
            If QBD.QBFileInfo(0).XmlMajor >= 4 Then
                .IncludeRetElementList.Add("TxnID")
                .IncludeRetElementList.Add("RefNumber")
            End If
        End With

        msgSetResponse = Sess.DoRequests(msgsetRequest)
        If msgSetResponse.ResponseList.GetAt(0).StatusCode <> 0 Then
            If msgSetResponse.ResponseList.GetAt(0).StatusCode = 1 Then
                MsgBox("No Sales Orders Found In Range", MsgBoxStyle.Critical, Globals.base.ProgramName)
            Else
                Hide()
                MsgBox("Error Getting Sales Orders:" & vbCrLf & msgSetResponse.ResponseList.GetAt(0).StatusMessage, MsgBoxStyle.Critical, Globals.base.ProgramName)
            End If
        Else
            iSalesOrderRetList = msgSetResponse.ResponseList.GetAt(0).Detail
            For i = 0 To iSalesOrderRetList.Count - 1
                Txn = QBD.Transaction.NewTransactionRow

                With iSalesOrderRetList.GetAt(i)
                    Txn.TxnID = .TxnID.GetValue
                    If .RefNumber IsNot Nothing Then Txn.RefN = .RefNumber.GetValue Else Txn.RefN = String.Empty
                End With

                QBD.Transaction.AddTransactionRow(Txn)
            Next i
        End If

        ZeroPad(QBD, "Transaction", "RefN")

        'fill txnline table
        GetSalesOrderDetail(QBD)

        Me.Hide()
    End Sub
#End Region
#Region "Fill Details"
    ''' <summary>
    ''' Fills the header fields and the TxnLine table for every Transaction row. It sends TxnIDs in
    ''' batches of 50 per request, and one request object is cleared and reused for each batch. The
    ''' counter i is shared between the While loop and the inner For loop, so each pass resumes
    ''' where the previous batch stopped. Any status other than 0 or 1 wipes both tables and
    ''' returns, so callers never see a half-loaded set.
    ''' </summary>
    Private Sub GetSalesOrderDetail(ByRef QBD As QBData)
        Dim i As Integer
        Dim RefN As String = String.Empty
        Dim MsgSetRequest As IMsgSetRequest

        i = 0
        'Initialize the message set request object
        MsgSetRequest = Sess.CreateMsgSetRequest(QBD.QBFileInfo(0).Country, QBD.QBFileInfo(0).XmlMajor, QBD.QBFileInfo(0).XmlMinor)

        While i < QBD.Transaction.Rows.Count
            MsgSetRequest.ClearRequests()

            With MsgSetRequest.AppendSalesOrderQueryRq
                ' Owner ID 0 asks for the public data-extension fields. ParseSalesOrderDetail and
                ' GetLine read them through DataExtRetList as "Other", "Other1", "Other2",
                ' Location and Barcode.
                .OwnerIDList.Add(CStr(0))
                If QBD.QBFileInfo(0).XmlMajor >= 4 Then
                    .IncludeRetElementList.Add("TxnID")
                    .IncludeRetElementList.Add("CustomerRef")
                    .IncludeRetElementList.Add("ClassRef")
                    .IncludeRetElementList.Add("TimeModified")
                    .IncludeRetElementList.Add("ShipDate")
                    .IncludeRetElementList.Add("DueDate")
                    .IncludeRetElementList.Add("BillAddress")
                    .IncludeRetElementList.Add("ShipAddress")
                    .IncludeRetElementList.Add("ShipMethodRef")
                    .IncludeRetElementList.Add("Memo")
                    .IncludeRetElementList.Add("CustomerMsgRef")
                    .IncludeRetElementList.Add("IsToBePrinted")
                    .IncludeRetElementList.Add("IsManuallyClosed")
                    .IncludeRetElementList.Add("PONumber")
                    .IncludeRetElementList.Add("DataExtRet")
                    .IncludeRetElementList.Add("SalesOrderLineRet")
                    .IncludeRetElementList.Add("SalesOrderLineGroupRet")
                End If

                ' Line items must be requested explicitly, otherwise ORSalesOrderLineRetList comes
                ' back empty and no TxnLine rows would be built.
                .IncludeLineItems.SetValue(True)

                ' RefN starts as the first order's number in this batch; the caption then reads
                ' "first to last".
                Try : RefN = QBD.Transaction(i).RefN : Catch ex As Exception : End Try
                ' Trace with 120 rows. The first pass adds rows 0 to 49. At i = 50, 50 Mod 50 is 0
                ' and the list is non-empty, so the loop exits with i = 50. The next pass starts
                ' with a cleared list, so row 50 is added, and the pass stops at 100. The last
                ' pass adds rows 100 to 119 and leaves i = 120, which ends the While loop.
                For i = i To QBD.Transaction.Rows.Count - 1
                    If (i Mod 50) = 0 AndAlso .ORTxnNoAccountQuery.TxnIDList.Count > 0 Then Exit For

                    .ORTxnNoAccountQuery.TxnIDList.Add(QBD.Transaction(i).TxnID)
                Next

                'it is set one too high from above
                Try : RefN &= " to " & QBD.Transaction(i - 1).RefN : Catch ex As Exception : End Try
            End With

            Me.Text = "Getting Detail for Sales Orders" & vbCrLf & RefN

            Dim msgSetResults As IMsgSetResponse = Sess.DoRequests(MsgSetRequest)
            ' A status of 1 means no order in this batch matched, and the batch is silently
            ' skipped. The dup list is passed through as Nothing.
            If msgSetResults.ResponseList.GetAt(0).StatusCode = 0 Then
                Dim dup As List(Of String) = Nothing
                For n As Integer = 0 To msgSetResults.ResponseList.GetAt(0).Detail.Count - 1
                    ParseSalesOrderDetail(QBD, msgSetResults.ResponseList.GetAt(0).Detail.GetAt(n), dup)
                Next
            ElseIf msgSetResults.ResponseList.GetAt(0).StatusCode <> 1 Then
                Hide()
                MsgBox("Error Getting Sales Orders:" & vbCrLf & msgSetResults.ResponseList.GetAt(0).StatusMessage, MsgBoxStyle.Critical, Globals.base.ProgramName)
                Show()
                Me.Text = "Clearing Up Errors"
                ' Rows are deleted from the end backwards. Deleting a freshly added row removes it
                ' from Rows, so counting upward would skip entries.
                For i = QBD.Transaction.Rows.Count - 1 To 0 Step -1
                    QBD.Transaction(i).Delete()
                Next
                For i = QBD.TxnLine.Rows.Count - 1 To 0 Step -1
                    QBD.TxnLine(i).Delete()
                Next

                Exit Sub
            End If
        End While
    End Sub
    ''' <summary>
    ''' Copies one order's header fields onto its existing Transaction row, found by TxnID. It then
    ''' sends each line to the GetLine overload that matches the line's kind. The fields requested
    ''' in GetSalesOrderDetail must cover everything read here.
    ''' </summary>
    Private Sub ParseSalesOrderDetail(ByRef QBD As QBData, ByVal ret As ISalesOrderRet, ByVal dupList As List(Of String))
        Dim i As Integer
        Dim Txn As TransactionRow = Nothing

        Try
            Txn = CType(QBD.Transaction.Select("TxnID = '" & ret.TxnID.GetValue & "'")(0), TransactionRow)
        Catch ex As Exception
        End Try
        Me.Text = "Getting Detail for Sales Order:" & vbCrLf & Txn.RefN

        With ret
            If (.CustomerRef IsNot Nothing) AndAlso (.CustomerRef.FullName IsNot Nothing) Then Txn.Name = .CustomerRef.FullName.GetValue
            If (.ClassRef IsNot Nothing) AndAlso (.ClassRef.FullName IsNot Nothing) Then Txn._Class = .ClassRef.FullName.GetValue
            Txn.ModDate = .TimeModified.GetValue
            If .ShipDate IsNot Nothing Then Txn.DDate = .ShipDate.GetValue
            If .DueDate IsNot Nothing Then Txn.DueDate = .DueDate.GetValue
            SetAddress(True, Txn, .BillAddress, QBD.QBFileInfo(0).Country)
            SetAddress(False, Txn, .ShipAddress, QBD.QBFileInfo(0).Country)
            If (.ShipMethodRef IsNot Nothing) AndAlso (.ShipMethodRef.FullName IsNot Nothing) Then Txn.ShipMethod = .ShipMethodRef.FullName.GetValue
            If .Memo IsNot Nothing Then Txn.Memo = .Memo.GetValue
            If (.CustomerMsgRef IsNot Nothing) AndAlso (.CustomerMsgRef.FullName IsNot Nothing) Then Txn.Msg = .CustomerMsgRef.FullName.GetValue
            If .IsToBePrinted IsNot Nothing Then Txn.IsToBePrinted = .IsToBePrinted.GetValue
            ' A missing IsManuallyClosed flag is taken as open.
            If .IsManuallyClosed Is Nothing Then Txn.IsClosed = False Else Txn.IsClosed = .IsManuallyClosed.GetValue
            ' ItemCount and TotalAmount are reset because both GetLine overloads only add to them.
            ' Without the reset, reloading an order would double its totals.
            Txn.ItemCount = 0
            Txn.TotalAmount = 0
            ' The Try blocks leave PON and Other unchanged when the order has no PO number or no
            ' matching custom field, instead of failing the whole order.
            Try : Txn.PON = .PONumber.GetValue : Catch ex As Exception : End Try
            Try : Txn.Other = GetCustomField(.DataExtRetList, "Other", Nothing) : Catch ex As Exception : End Try

            ' An order with no lines keeps its header row but gets no TxnLine rows.
            If .ORSalesOrderLineRetList Is Nothing Then Exit Sub

            For i = 0 To .ORSalesOrderLineRetList.Count - 1
                ' Each entry holds either a plain line or a group. The declared type of the
                ' argument decides which GetLine overload runs.
                If .ORSalesOrderLineRetList.GetAt(i).SalesOrderLineGroupRet Is Nothing Then
                    GetLine(Txn, QBD, .ORSalesOrderLineRetList.GetAt(i).SalesOrderLineRet, dupList)
                Else
                    GetLine(Txn, QBD, .ORSalesOrderLineRetList.GetAt(i).SalesOrderLineGroupRet, dupList)
                End If
            Next i
        End With
    End Sub
    ''' <summary>
    ''' Handles a group line. When the "Group" filter setting is on, the whole group becomes one
    ''' TxnLine row named after the group. When it is off, each member line is processed on its own
    ''' through the plain-line overload. Lines with the same name on the same order are merged into
    ''' one row, and the order's ItemCount and TotalAmount are kept in step.
    ''' </summary>
    Private Sub GetLine(ByVal hr As TransactionRow, ByVal QBD As QBData, ByVal l As ISalesOrderLineGroupRet, ByVal dupList As List(Of String))
        If GetProgKeyStr("Group", False, "ItemFilters") Then
            Dim Closed As Boolean
            Dim Invoiced As Double
            Dim IQty As Double

            Dim txn As TxnLineRow = Nothing
            Dim it As String = String.Empty
            Dim iut As String = String.Empty
            Dim iu As String = String.Empty
            Dim iuc As Double = 1

            ' If the group has no ItemGroupRef name, the line is marked Non-Scannable and it stays
            ' empty.
            Try
                it = l.ItemGroupRef.FullName.GetValue
                iut = "Group"
            Catch ex As Exception
                iut = "Non-Scannable"
            End Try

            ' The unit set comes from the line's override, or else from the item list entry. The
            ' line's unit name then picks the abbreviation and ratio. Any missing piece falls back
            ' to "ea" with ratio 1.
            Try
                If l.OverrideUOMSetRef IsNot Nothing Then
                    iu = l.OverrideUOMSetRef.FullName.GetValue
                Else
                    iu = QBD.ItemList.FindByName(it).UOM
                End If
                With QBD.UOM.FindByListIDUnitName(iu, l.UnitOfMeasure.GetValue)
                    iu = .Abbreviation
                    iuc = .Ratio
                End With
            Catch ex As Exception
                iu = "ea"
                iuc = 1
            End Try

            ' Looks for a row already created for this order and name. Apostrophes are doubled so
            ' names like "Men's" do not break the Select filter.
            Try : txn = CType(QBD.TxnLine.Select("TxnID = '" & hr.TxnID & "' And Name = '" & it.Replace("'", "''") & "'")(0), TxnLineRow) : Catch ex As Exception : End Try
            ' A group with no quantity counts as 1. That value is also the divisor
            ' GetGroupClosedInvoiced uses to scale member lines.
            If l.Quantity Is Nothing Then IQty = 1 Else IQty = l.Quantity.GetValue
            GetGroupClosedInvoiced(Closed, Invoiced, l.SalesOrderLineRetList, IQty)

            ' The order's TotalAmount adds up the group total, whether or not the group merges
            ' into an existing row.
            If l.TotalAmount IsNot Nothing Then hr.TotalAmount += l.TotalAmount.GetValue

            ' Non-Scannable lines never merge, so each gets its own row even when the names match.
            If (txn IsNot Nothing) AndAlso (iut <> "Non-Scannable") Then
                'Add in item to item with the same name
                hr.ItemCount -= txn.LineQty

                ' When the stored conversion is no larger than the new one, quantities are added
                ' in the stored unit. Otherwise both are restated in the new unit. Example: stored
                ' LineQty 2 with Conversion 1, new IQty 24 with iuc 12 gives (2*1 + 24) / 12 ≈
                ' 2.17, and the row switches to unit iu with Conversion 12.
                If txn.Conversion <= iuc Then
                    txn.LineQty += IQty / txn.Conversion
                    txn.PrevQty += Invoiced / txn.Conversion
                Else
                    txn.LineQty = (txn.LineQty * txn.Conversion + IQty) / iuc
                    txn.PrevQty = (txn.PrevQty * txn.Conversion + Invoiced) / iuc
                    txn.Conversion = iuc
                    txn.Unit = iu
                End If

                hr.ItemCount += txn.LineQty

                ' A merged row stays closed only if every part merged into it is closed.
                txn.IsClosed = (txn.IsClosed AndAlso Closed)
                txn.RemQty = txn.LineQty - txn.PrevQty
            Else
                txn = QBD.TxnLine.NewTxnLineRow
                With txn
                    .TxnID = hr.TxnID
                    .IsClosed = Closed
                    If it <> "" Then .Name = it
                    .Type = iut
                    ' A Non-Scannable row gets status Fix and zero quantities, so it adds nothing
                    ' to ItemCount.
                    If iut = "Non-Scannable" Then
                        .Status = StatusType.Fix
                        .LineQty = 0
                        .PrevQty = 0
                        .ScanQty = 0
                        .RemQty = 0
                        .HasSerial = False
                        .HasLot = False
                        .Unit = iu
                        .Conversion = iuc
                    Else
                        .HasSerial = GetItemSerial(QBD, it)
                        .HasLot = GetItemLot(QBD, it)
                        ' For a new scannable row, RemQty is set to LineQty minus PrevQty, and
                        ' ItemCount adds LineQty.
                        .LineQty = IQty / iuc
                        .PrevQty = Invoiced / iuc
                        .ScanQty = 0
                        .RemQty = .LineQty - .PrevQty
                        hr.ItemCount += .LineQty
                        .Unit = iu
                        .Conversion = iuc
                    End If
                    If l.Desc IsNot Nothing Then .Description = l.Desc.GetValue

                    ' The custom-field names for Location and Barcode come from the CustomFields
                    ' settings. A lookup failure leaves that column unset rather than dropping the
                    ' line.
                    Try : .Location = GetItemCustomField(l.DataExtRetList, QBD, it, GetProgKeyStr("Location", "", "CustomFields"), it) : Catch ex As System.Exception : End Try
                    Try : .Barcode = GetItemCustomField(l.DataExtRetList, QBD, it, GetProgKeyStr("Barcode", "", "CustomFields"), it) : Catch ex As System.Exception : End Try
                    Try : .Other1 = GetCustomField(l.DataExtRetList, "Other1", Nothing) : Catch ex As System.Exception : End Try
                    Try : .Other2 = GetCustomField(l.DataExtRetList, "Other2", Nothing) : Catch ex As System.Exception : End Try
                End With
                QBD.TxnLine.AddTxnLineRow(txn)
            End If
        Else
            ' With the group setting off, each member is handled by the plain-line overload, which
            ' does its own merging by item name.
            For i As Integer = 0 To l.SalesOrderLineRetList.Count - 1
                GetLine(hr, QBD, l.SalesOrderLineRetList.GetAt(i), dupList)
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Works out the closed state and invoiced amount for a whole group from its member lines. For
    ''' each member, li is the member quantity (1 if missing) divided by the group quantity qty.
    ''' Closed takes the value of the last member that carries an explicit flag. Invoiced keeps
    ''' whichever member's Invoiced times li has the largest absolute value. A group with no member
    ''' flags or amounts returns False and 0.
    ''' </summary>
    Private Sub GetGroupClosedInvoiced(ByRef Closed As Boolean, ByRef Invoiced As Double, ByVal Items As ISalesOrderLineRetList, ByVal qty As Double)
        Dim li As Double
        Dim m As ISalesOrderLineRet

        Closed = False
        Invoiced = 0
        For i As Integer = 0 To Items.Count - 1
            m = Items.GetAt(i)
            If (m.Quantity Is Nothing) Then li = 1 / qty Else li = m.Quantity.GetValue / qty
            If Not (m.IsManuallyClosed Is Nothing) Then Closed = m.IsManuallyClosed.GetValue()
            If (m.Invoiced IsNot Nothing) AndAlso (Math.Abs(Invoiced) < Math.Abs(m.Invoiced.GetValue * li)) Then Invoiced = m.Invoiced.GetValue * li
        Next i
    End Sub
    ''' <summary>
    ''' Handles a plain line. It resolves the item's type and unit, adds the line amount to the
    ''' order total, then either merges the line into an existing row for the same item on this
    ''' order or creates a new row. ItemCount on the header always tracks the sum of LineQty over
    ''' the scannable rows.
    ''' </summary>
    Private Sub GetLine(ByVal hr As TransactionRow, ByVal QBD As QBData, ByVal l As ISalesOrderLineRet, ByVal dupList As List(Of String))
        Dim Txn As TxnLineRow = Nothing
        Dim it As String = String.Empty
        Dim iut As String
        Dim iu As String = String.Empty
        Dim iuc As Double = 1

        Try
            it = l.ItemRef.FullName.GetValue
            ' If the item is not in ItemList, reading its members fails and the catch marks the
            ' line Non-Scannable with "ea" and ratio 1. A line without an ItemRef takes the same
            ' path.
            With QBD.ItemList.FindByName(it)
                iut = .Type
                Try
                    If l.OverrideUOMSetRef IsNot Nothing Then
                        iu = l.OverrideUOMSetRef.FullName.GetValue
                    Else
                        iu = .UOM
                    End If
                    With QBD.UOM.FindByListIDUnitName(iu, l.UnitOfMeasure.GetValue)
                        iu = .Abbreviation
                        iuc = .Ratio
                    End With
                Catch ex As Exception
                    iu = "ea"
                    iuc = 1
                End Try
            End With
        Catch ex As Exception
            iut = "Non-Scannable"
            iu = "ea"
            iuc = 1
        End Try

        Try
            Txn = CType(QBD.TxnLine.Select("TxnID = '" & hr.TxnID & "' And Name = '" & it.Replace("'", "''") & "'")(0), TxnLineRow)
        Catch ex As Exception
        End Try

        If l.Amount IsNot Nothing Then hr.TotalAmount += l.Amount.GetValue

        If (Txn IsNot Nothing) AndAlso (iut <> "Non-Scannable") Then
            'Add in item to item with the same name

            If l.IsManuallyClosed Is Nothing Then Txn.IsClosed = False Else Txn.IsClosed = (Txn.IsClosed AndAlso l.IsManuallyClosed.GetValue)

            ' Same-or-larger stored conversion: the new quantity is divided by the stored
            ' conversion and added. A line without a quantity adds iuc / Conversion; for example,
            ' stored Conversion 1 and iuc 12 adds 12.
            If (Txn.Conversion <= iuc) Then
                If (l.Quantity Is Nothing) Then
                    Txn.LineQty += (1 * iuc) / Txn.Conversion
                    hr.ItemCount += (1 * iuc) / Txn.Conversion
                Else
                    Txn.LineQty += l.Quantity.GetValue / Txn.Conversion
                    hr.ItemCount += l.Quantity.GetValue / Txn.Conversion
                End If
                If Not l.Invoiced Is Nothing Then
                    Txn.PrevQty += l.Invoiced.GetValue / Txn.Conversion
                End If
            Else
                ' The stored conversion is larger, so the row is restated in the new unit.
                ' Example: LineQty 24 with Conversion 1 and a new line of quantity 2 with iuc 12
                ' becomes 24/12 + 2/12 ≈ 2.17. ItemCount first drops the old LineQty and then adds
                ' the new one.
                hr.ItemCount -= Txn.LineQty
                Txn.LineQty = (Txn.LineQty * Txn.Conversion) / iuc
                If (l.Quantity Is Nothing) Then
                    Txn.LineQty += 1
                Else
                    Txn.LineQty += l.Quantity.GetValue / iuc
                End If
                Txn.PrevQty = (Txn.PrevQty * Txn.Conversion) / iuc
                If Not l.Invoiced Is Nothing Then
                    Txn.PrevQty += l.Invoiced.GetValue / iuc
                End If
                hr.ItemCount += Txn.LineQty
                Txn.Conversion = iuc
                Txn.Unit = iu
            End If

            Txn.RemQty = Txn.LineQty - Txn.PrevQty
        Else
            Txn = QBD.TxnLine.NewTxnLineRow
            With Txn
                .TxnID = hr.TxnID
                If l.IsManuallyClosed Is Nothing Then .IsClosed = False Else .IsClosed = l.IsManuallyClosed.GetValue
                If it <> "" Then .Name = it
                .Type = iut
                If iut = "Non-Scannable" Then
                    .Status = StatusType.Fix
                    .LineQty = 0
                    .PrevQty = 0
                    .ScanQty = 0
                    .RemQty = 0
                    .HasSerial = False
                    .HasLot = False
                    .Conversion = iuc
                    .Unit = iu
                Else
                    .HasSerial = GetItemSerial(QBD, it)
                    .HasLot = GetItemLot(QBD, it)
                    ' A missing quantity counts as one unit, without dividing by iuc.
                    If l.Quantity Is Nothing Then
                        .LineQty = 1
                        hr.ItemCount += 1
                    Else
                        .LineQty = l.Quantity.GetValue / iuc
                        hr.ItemCount += (l.Quantity.GetValue / iuc)
                    End If
                    If l.Invoiced Is Nothing Then
                        .PrevQty = 0
                    Else
                        .PrevQty = l.Invoiced.GetValue / iuc
                    End If
                    .ScanQty = 0
                    .RemQty = .LineQty - .PrevQty
                    .Unit = iu
                    .Conversion = iuc
                End If
                If l.Desc IsNot Nothing Then .Description = l.Desc.GetValue

                Try : .Location = GetItemCustomField(l.DataExtRetList, QBD, it, GetProgKeyStr("Location", "", "CustomFields"), it) : Catch ex As System.Exception : End Try
                Try : .Barcode = GetItemCustomField(l.DataExtRetList, QBD, it, GetProgKeyStr("Barcode", "", "CustomFields"), it) : Catch ex As System.Exception : End Try
                Try : .Other1 = GetCustomField(l.DataExtRetList, "Other1", Nothing) : Catch ex As System.Exception : End Try
                Try : .Other2 = GetCustomField(l.DataExtRetList, "Other2", Nothing) : Catch ex As System.Exception : End Try
            End With
            QBD.TxnLine.AddTxnLineRow(Txn)
        End If
    End Sub
#End Region
#End Region

#Region "New Form Functions"
    ''' <summary>
    ''' The three sales-order print entries come before whatever the base class adds. Both pick-list
    ''' entries share MenuModeType.PickList.
    ''' </summary>
    Public Overrides Sub SetUpPrintMenus(ByRef Menu As System.Windows.Forms.ToolStripMenuItem, ByVal Handler As System.EventHandler)
        AddMenu(Menu, "All Pick Lists", Handler, MenuModeType.PickList)
        AddMenu(Menu, "Pick List", Handler, MenuModeType.PickList)
        AddMenu(Menu, "Packing Slip", Handler, MenuModeType.PackList)
        MyBase.SetUpPrintMenus(Menu, Handler)
    End Sub
    Public Overrides ReadOnly Property NewTxnName() As String
        Get
            Return "Invoice"
        End Get
    End Property
    Protected Overrides ReadOnly Property HelpDataFile() As IO.Stream
        Get
            ' GetManifestResourceStream returns Nothing when no embedded resource has this exact
            ' name, so the resource name must match the project's default namespace and file path.
            Return System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("Sales_Order_Verification.VerificationHelpKeys.txt")
        End Get
    End Property
    Protected Overrides ReadOnly Property HelpFileName() As String
        Get
            Return "Master SOV .NET Manual 2006.chm"
        End Get
    End Property
#End Region

#Region "UpdateAccount"
    ''' <summary>
    ''' Handles status 500 from a TxnID query. The TxnID is taken as the text between the first two
    ''' double quotes of the status message. Every LineDetailData row with that TxnID is flagged
    ''' deleted, and True is returned so the caller retries without it. Any other status returns
    ''' False.
    ''' </summary>
    Private Function TxnDeleted(ByVal res As IResponse, ByVal qbd As QBData) As Boolean
        Dim s As String
        If res.StatusCode <> 500 Then Return False
        s = res.StatusMessage.Split(""""c)(1)
        For Each ldr As LineDetailDataRow In qbd.LineDetailData.Select("TxnID = '" & s & "'")
            Me.Text = "Updating records for" & vbCrLf & "Sales Order #" & ldr.RefN & vbCrLf & "deleted from QuickBooks"
            ldr.TxnDeleted = True
        Next
        Return True
    End Function
    ''' <summary>
    ''' Refreshes RefN, Entity and Class on saved line-detail rows. The query loop repeats while
    ''' QuickBooks reports a missing transaction, and TxnDeleted flags that transaction so the next
    ''' pass leaves it out. Afterwards every LineDetailData row sharing a returned TxnID is updated,
    ''' not only the rows passed in.
    ''' </summary>
    Protected Overrides Sub UpdateLineItemDetails(ByRef qbd As QBData, ByVal Rows() As QBData.LineDetailDataRow)
        Show()
        Me.Text = "Updating Line Item Details"

        Dim i As Integer
        Dim msgsetRequest As IMsgSetRequest
        Dim msgSetResponse As IMsgSetResponse
        Dim iSalesOrderRetList As ISalesOrderRetList
        Dim s As String = ""
        Do
            msgsetRequest = Sess.CreateMsgSetRequest(qbd.QBFileInfo(0).Country, qbd.QBFileInfo(0).XmlMajor, qbd.QBFileInfo(0).XmlMinor)

            'Define the transaction query request
            With msgsetRequest.AppendSalesOrderQueryRq
                'Set attributes
                For i = 0 To Rows.Length - 1
                    ' Only repeats next to each other are skipped, so Rows must be grouped by
                    ' TxnID to send each ID once. Rows already flagged TxnDeleted are never sent.
                    If Not s = Rows(i).TxnID AndAlso Not Rows(i).TxnDeleted Then
                        s = Rows(i).TxnID
                        .ORTxnNoAccountQuery.TxnIDList.Add(s)
                    End If
                Next
                If qbd.QBFileInfo(0).XmlMajor >= 4 Then
                    .IncludeRetElementList.Add("TxnID")
                    .IncludeRetElementList.Add("RefNumber")
                    .IncludeRetElementList.Add("ClassRef")
                    .IncludeRetElementList.Add("CustomerRef")
                End If
            End With
            msgSetResponse = Sess.DoRequests(msgsetRequest)
        Loop While TxnDeleted(msgSetResponse.ResponseList.GetAt(0), qbd)

        Me.Text = "Updating Line Item Details"
        If msgSetResponse.ResponseList.GetAt(0).StatusCode <> 0 Then
            If msgSetResponse.ResponseList.GetAt(0).StatusCode <> 1 Then
                Hide()
                MsgBox("Error Getting Sales Orders:" & vbCrLf & msgSetResponse.ResponseList.GetAt(0).StatusMessage, MsgBoxStyle.Critical, Globals.base.ProgramName)
                Exit Sub
            End If
        Else
            'Get the response
            iSalesOrderRetList = msgSetResponse.ResponseList.GetAt(0).Detail
            For i = 0 To iSalesOrderRetList.Count - 1
                With iSalesOrderRetList.GetAt(i)
                    ' Rows is reassigned here. Because the array is passed ByVal, the caller's
                    ' array is unchanged.
                    Rows = qbd.LineDetailData.Select("TxnID = '" & .TxnID.GetValue & "'")
                    For j As Integer = 0 To Rows.Length - 1
                        ' Each field has its own Try, so an absent RefNumber, customer or class
                        ' clears only that column.
                        Try
                            Rows(j).RefN = .RefNumber.GetValue
                        Catch ex As Exception
                            Rows(j).RefN = ""
                        End Try

                        Try
                            Rows(j).Entity = .CustomerRef.FullName.GetValue
                        Catch ex As Exception
                            Rows(j).Entity = ""
                        End Try

                        Try
                            Rows(j)._Class = .ClassRef.FullName.GetValue
                        Catch ex As Exception
                            Rows(j)._Class = ""
                        End Try
                    Next j
                End With
            Next i
        End If

        Me.Hide()
    End Sub
#End Region

#Region "Create Txn"
    Public Overrides ReadOnly Property TxnPopupType() As String
        Get
            Return CStr(ENTxnDisplayModTxnType.tdmttSalesOrder)
        End Get
    End Property
    ''' <summary>
    ''' Invoice creation is only offered when the company file's qbXML major version is 6 or higher.
    ''' </summary>
    Public Overrides Function IsCreateNewTxn(ByVal major As Byte, ByVal minor As Byte) As Boolean
        Return (major >= 6)
    End Function
    ''' <summary>
    ''' Turns the selected Update rows into invoices, one per run of rows sharing the same Who and
    ''' TxnID. Rows of a run are deleted only after its invoice is sent. An InvoiceException keeps
    ''' the rows and adds the message to Errors, which also collects SendInvoice's over-count notes.
    ''' Any other exception ends the whole batch.
    ''' </summary>
    Protected Overrides Sub CreateNewTxn(ByRef QBD As QBData)
        Show()
        Dim Errors As New System.Text.StringBuilder
        Dim ARAccount As String = CStr(GetAccount())

        Me.Text = "Sending Invoices"
        ' Sorting by Who, then TxnID, then _Item makes each scanner's rows for one sales order
        ' contiguous, which the run detection below depends on.
        Dim uds() As UpdateRow = CType(QBD.Update.Select("Selected = true", "Who, TxnID, _Item"), QBData.UpdateRow())
        If uds.Length > 0 Then
            Dim i, j As Integer
            Dim st As Integer = 0
            Dim curWho As String = GetWho(uds(st))
            Dim curTxnID As String = uds(st).TxnID
            ' Example: sorted rows (A,T1), (A,T1), (B,T1). At i = 2 the scanner changes, so rows 0
            ' to 1 become one invoice and st moves to 2. Row 2 is sent after the loop.
            For i = 1 To uds.Length - 1
                If (curWho <> GetWho(uds(i))) Or (curTxnID <> uds(i).TxnID) Then
                    Try
                        ' MakeInvoice runs while the arguments are evaluated, so it sets the tax
                        ' codes before SendInvoice uses them.
                        SendInvoice(QBD, MakeInvoice(QBD, uds, st, i - 1), GetCustomer(uds(st)), curWho, uds(st).RefN, uds(st).TxnID, ARAccount, Errors)
                        For j = st To i - 1
                            uds(j).Delete()
                        Next
                    Catch ex As InvoiceException
                        Errors.Append(ex.Message)
                        Errors.Append(vbCrLf)
                    End Try

                    st = i
                    curWho = GetWho(uds(st))
                    curTxnID = uds(st).TxnID
                End If
            Next
            Try
                ' When the For loop finishes, i is uds.Length, so this sends the last run, rows st
                ' through Length - 1. With a single row the loop never runs, i is 1, and row 0 is
                ' sent.
                SendInvoice(QBD, MakeInvoice(QBD, uds, st, i - 1), GetCustomer(uds(st)), curWho, uds(st).RefN, uds(st).TxnID, ARAccount, Errors)
                For j = st To i - 1
                    uds(j).Delete()
                Next
            Catch ex As InvoiceException
                Errors.Append(ex.Message)
                Errors.Append(vbCrLf)
            End Try
        End If

        Hide()
        If Errors.Length > 0 Then MsgBox(Errors.ToString, MsgBoxStyle.Information)

    End Sub
    ''' <summary>
    ''' Builds the invoice line table for the Update rows st through sp, which all belong to one
    ''' sales order. First it adds one line per sales-order line, holding the quantity still open.
    ''' Then it spreads the scanned quantities over those lines. Scans that do not fit become extra
    ''' lines with no link to the order. It returns Nothing when no lines remain.
    ''' </summary>
    Private Function MakeInvoice(ByVal qbd As QBData, ByVal rows() As UpdateRow, ByVal st As Integer, ByVal sp As Integer) As ILineDataTable
        Me.Text = "Getting SO#: " & rows(st).RefN

        Dim i As Integer
        Dim m As Double
        Dim s As Integer

        Dim IRD As New ILineDataTable
        ItemTaxCode = Nothing : CustTaxCode = Nothing

        'Get Item Lines
        'Create Message Set Request Object
        Dim MsgSetRequest As IMsgSetRequest = Sess.CreateMsgSetRequest(qbd.QBFileInfo(0).Country, qbd.QBFileInfo(0).XmlMajor, qbd.QBFileInfo(0).XmlMinor)
        'Get the invoice
        With MsgSetRequest.AppendSalesOrderQueryRq
            .OwnerIDList.Add(CStr(0))
            .IncludeLineItems.SetValue(True)
            .ORTxnNoAccountQuery.TxnIDList.Add(rows(st).TxnID)
        End With
        Dim msgSetResults As IMsgSetResponse = Sess.DoRequests(MsgSetRequest)
        If msgSetResults.ResponseList.GetAt(0).StatusCode = 0 Then
            Dim sor As ISalesOrderRet = msgSetResults.ResponseList.GetAt(0).Detail.GetAt(0)
            ' The If guard turns a missing line list into zero iterations, so the loop body never
            ' touches Nothing.
            For k As Integer = 0 To If(sor.ORSalesOrderLineRetList Is Nothing, 0, sor.ORSalesOrderLineRetList.Count) - 1
                Dim ol As IORSalesOrderLineRet = sor.ORSalesOrderLineRetList.GetAt(k)
                ' The tax codes are read from the order header inside the line loop. An order with
                ' no lines leaves both codes as Nothing.
                If Not sor.CustomerSalesTaxCodeRef Is Nothing AndAlso Not sor.CustomerSalesTaxCodeRef.ListID Is Nothing Then
                    CustTaxCode = sor.CustomerSalesTaxCodeRef.ListID.GetValue()
                End If
                If Not sor.ItemSalesTaxRef Is Nothing AndAlso Not sor.ItemSalesTaxRef.ListID Is Nothing Then
                    ItemTaxCode = sor.ItemSalesTaxRef.ListID.GetValue()
                End If

                If ol.SalesOrderLineGroupRet Is Nothing Then
                    GetLine(IRD, rows(st).TxnID, ol.SalesOrderLineRet, qbd.DiscountItems)
                Else
                    With ol.SalesOrderLineGroupRet
                        For s = 0 To .SalesOrderLineRetList.Count - 1
                            Try : m = .Quantity.GetValue : Catch ex As Exception : m = 1 : End Try
                            ' With the group setting on, GetLine receives the group quantity (1 if
                            ' missing) so it can compute member units per group unit. With the
                            ' setting off it receives 0, which gives a multiplier of 1.
                            GetLine(IRD, rows(st).TxnID, .SalesOrderLineRetList.GetAt(s), qbd.DiscountItems, .ItemGroupRef.FullName.GetValue, If(CBool(GetProgKeyStr("Group", False, "ItemFilters")), m, 0))
                        Next
                    End With
                End If
            Next
        ElseIf (msgSetResults.ResponseList.GetAt(0).StatusCode <> 1) Then
            ' Status 1 (order not found) is not treated as an error. The table then holds no order
            ' lines, and the scans all become unlinked lines.
            Throw New InvoiceException(InvoiceException.IExeceptionType.Create, "Could Not Create Invoice:" & vbCrLf & msgSetResults.ResponseList.GetAt(0).StatusMessage)
        End If

        'Add Scan Data Lines
        Me.Text = "Creating Invoice For SO#: " & rows(st).RefN
        ' With groups on, a scan can match a group name or an ungrouped item, and a scan matching
        ' neither is dropped. Without groups, every scan is matched by item name, and any excess
        ' always becomes an unlinked line.
        If GetProgKeyStr("Group", False, "ItemFilters") Then
            For i = st To sp
                AddToIItemsWithGroups(IRD, New UpdateLine(rows(i), qbd, ""))
            Next
        Else
            For i = st To sp
                AddToIItems(IRD, New UpdateLine(rows(i), qbd, ""))
            Next
        End If

        Dim il As ILineRow
        For i = 0 To IRD.Rows.Count - 1
            il = CType(IRD.Rows(i), ILineRow)
            ' Discount items are forced to Qty 0 so SendInvoice adds them through its discount
            ' branch. Linked lines always have QtyRem of 0 or more, so the delete condition only
            ' removes unlinked lines (QtyRem -1) whose quantity is zero or negative.
            If Not qbd.DiscountItems.FindByName(il.ItemName) Is Nothing Then
                il.Qty = 0
            ElseIf (il.Qty <= 0) AndAlso (il.Qty > il.QtyRem) Then
                il.Delete()
            End If
        Next

        ' Returning Nothing makes SendInvoice throw a Create InvoiceException, which leaves the
        ' scan rows in place.
        If IRD.Rows.Count = 0 Then Return Nothing

        IRD.AcceptChanges()

        Return IRD

    End Function

    ''' <summary>
    ''' Scans first try the lines of a group whose name equals the scanned item, ordered by member
    ''' name and then Order. Next they try lines for the item itself that sit outside any group. If
    ''' neither exists, the scan adds nothing to the invoice.
    ''' </summary>
    Private Sub AddToIItemsWithGroups(ByVal ird As ILineDataTable, ByVal u As UpdateLine)
        ' Try adding to a group
        Dim iArray() As InvoiceData.ILineRow = CType(ird.Select("GroupName = '" & u.ItemFixed & "'", "ItemName, Order"), InvoiceData.ILineRow())
        If iArray.Length <> 0 Then
            'Found Group, add rest to it (Have Item/Group)
            AddToIGroups(ird, iArray, u)
        Else : iArray = CType(ird.Select("ItemName = '" & u.ItemFixed & "' AND GroupName = ''", "Order"), InvoiceData.ILineRow())
            If iArray.Length <> 0 Then
                AddToIItems(ird, iArray, u)
                'Found item unconnected to a group (Has Item/Doesn't Have Group)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Without group handling, a scan goes to every line with the same item name, group or not, in
    ''' Order sequence. With no match, AddToIItems adds an unlinked line for the full quantity.
    ''' </summary>
    Private Sub AddToIItems(ByVal ird As ILineDataTable, ByVal u As UpdateLine)
        Dim iArray() As ILineRow = CType(ird.Select("ItemName = '" & u.ItemFixed & "'", "Order"), ILineRow())
        AddToIItems(ird, iArray, u)
    End Sub
    ''' <summary>
    ''' irlines is sorted by ItemName, so each member name forms a run. Every run gets the group
    ''' scan re-expressed for that member, and any leftover for a member becomes its own unlinked
    ''' line. irlines must not be empty, which the caller checks.
    ''' </summary>
    Private Sub AddToIGroups(ByVal ird As ILineDataTable, ByVal irlines() As ILineRow, ByVal u As UpdateLine)
        Dim gn As String = irlines(0).ItemName

        Dim i, st As Integer

        st = 0
        For i = 1 To irlines.Length - 1
            If gn <> irlines(i).ItemName Then
                AddToIItems(ird, irlines, st, i - 1, New UpdateLine(u, gn))
                st = i
                gn = irlines(i).ItemName
            End If
        Next
        AddToIItems(ird, irlines, st, i - 1, New UpdateLine(u, gn))
    End Sub
    Private Sub AddToIItems(ByVal ird As ILineDataTable, ByVal irlines() As ILineRow, ByVal u As UpdateLine)
        AddToIItems(ird, irlines, 0, irlines.Length - 1, u)
    End Sub
    ''' <summary>
    ''' Pours the scan into lines srt through stp in order and stops once it is fully placed.
    ''' Anything left over becomes a new unlinked line with QtyRem -1 (no limit), multiplier 1, and
    ''' the next Order value.
    ''' </summary>
    Private Sub AddToIItems(ByVal ird As ILineDataTable, ByVal irlines() As ILineRow, ByVal srt As Integer, ByVal stp As Integer, ByVal u As UpdateLine)
        For i As Integer = srt To stp
            u = AddToIItem(irlines(i), u)
            If u.Qty <= 0 Then Exit Sub
        Next
        ird.AddILineRow("", "", -1, u.Qty, 1, u.ItemName, u.Group, ird.Rows.Count, u.GetLIStr(""))
    End Sub
    ''' <summary>
    ''' Places as much of one scan as fits on a line; rq is the scan in line units, u.Qty times
    ''' GrpMul. Example: QtyRem 5, Qty 2, GrpMul 1, scan 4. Since 2+4 is not below 5, the line fills
    ''' to 5, 3 is recorded in SLN, and 1 is returned for the next line. An exact fit also takes the
    ''' fill branch and returns 0.
    ''' </summary>
    Private Function AddToIItem(ByVal r As ILineRow, ByVal u As UpdateLine) As UpdateLine
        Dim rq As Double = FixFloat(u.Qty * r.GrpMul)
        If (r.Qty + rq < r.QtyRem) Or (r.QtyRem = -1) Then
            r.Qty += rq
            u.Qty = 0
            r.SLN = u.GetLIStr(r.SLN)
        Else
            rq -= (r.QtyRem - r.Qty)
            If (r.GrpMul <> 0) Then
                r.SLN = u.GetLIStr((r.QtyRem - r.Qty) / r.GrpMul, r.SLN)
                u.Qty = rq / r.GrpMul
            End If
            r.Qty = r.QtyRem
        End If
        Return u
    End Function
    ''' <summary>
    ''' Adds one sales-order line to the invoice table. QtyRem is the ordered quantity minus the
    ''' invoiced quantity, never below 0. Qty starts at 0. GrpMul is the member quantity divided by
    ''' the group quantity gqty, or 1 for ungrouped lines; group 2 with member 6 gives 3. Lines
    ''' without an item name are skipped.
    ''' </summary>
    Private Sub GetLine(ByVal ird As ILineDataTable, ByVal txnid As String, ByVal line As ISalesOrderLineRet, ByVal disc As QBData.DiscountItemsDataTable, Optional ByVal gname As String = "", Optional ByVal gqty As Double = 0)
        Dim LQty As Double
        If line.Quantity Is Nothing Then LQty = 1 Else LQty = line.Quantity.GetValue
        If gqty <> 0 Then
            gqty = (LQty / gqty)
        Else
            gqty = 1
        End If

        If (line.Invoiced IsNot Nothing) Then LQty -= line.Invoiced.GetValue
        If LQty < 0 Then LQty = 0

        If Not (line.ItemRef Is Nothing) AndAlso Not (line.ItemRef.FullName Is Nothing) Then _
            ird.AddILineRow(txnid, line.TxnLineID.GetValue, LQty, 0, gqty, line.ItemRef.FullName.GetValue, gname, ird.Rows.Count, String.Empty)
    End Sub
    ''' <summary>
    ''' Sends one InvoiceAdd for a prepared line table, linking each line to its sales-order line
    ''' where possible. Failures throw InvoiceException: TaxCode when the message mentions tax, Send
    ''' otherwise. After a successful send, every unlinked (over-count) line is reported in errs,
    ''' and its quantity is passed negated to AddScanDataLine.
    ''' </summary>
    Private Sub SendInvoice(ByVal qbd As QBData, ByVal IRD As ILineDataTable, ByVal customer As String, ByVal who As String, ByVal so As String, ByVal txnid As String, ByVal account As String, ByRef errs As System.Text.StringBuilder)
        Dim de As DiscountItemsRow
        Dim il As ILineRow = Nothing
        Dim ik As ILineRow
        Dim s As String
        Dim allValid As Boolean

        If IRD Is Nothing Then Throw New InvoiceException(InvoiceException.IExeceptionType.Create, "Could Not Create Invoice")
        If customer = "" Then Throw New InvoiceException(InvoiceException.IExeceptionType.Customer, "SO #" & so & " Has No Customer" & vbCrLf & "Scans against this SO were removed")

        'Create Msg Set Request Object
        Dim msgsetRequest As IMsgSetRequest = Sess.CreateMsgSetRequest(qbd.QBFileInfo(0).Country, qbd.QBFileInfo(0).XmlMajor, qbd.QBFileInfo(0).XmlMinor)

        'Set up invoice
        Dim memo As String = "Created By " & ProgramName
        If who <> "" Then memo &= " Scan By: " & who
        With msgsetRequest.AppendInvoiceAddRq
            .CustomerRef.FullName.SetValue(customer)
            .TxnDate.SetValue(Now)
            .Memo.SetValue(memo)
            ' An empty account setting leaves ARAccountRef unset.
            If Not String.IsNullOrEmpty(account) Then .ARAccountRef.FullName.SetValue(account)
            If Not String.IsNullOrEmpty(ItemTaxCode) Then .ItemSalesTaxRef.ListID.SetValue(ItemTaxCode)
            If Not String.IsNullOrEmpty(CustTaxCode) Then .CustomerSalesTaxCodeRef.ListID.SetValue(CustTaxCode)

            'Loop throug each item
            Dim IRDrows() As DataRow = IRD.Select("", "Order")
            For i As Integer = 0 To IRDrows.Length - 1
                ik = CType(IRDrows(i), ILineRow)
                ' Only positive quantities are invoiced as item lines. Zero or negative lines are
                ' considered only for discounts.
                If ik.Qty > 0 Then
                    'Add item line
                    With .ORInvoiceLineAddList.Append().InvoiceLineAdd
                        ' Linked lines refer to the sales-order line by TxnID and TxnLineID.
                        ' Unlinked over-count lines name the item instead.
                        If ik.TxnLineID <> "" Then
                            .LinkToTxn.TxnID.SetValue(ik.TxnID)
                            .LinkToTxn.TxnLineID.SetValue(ik.TxnLineID)
                        Else : .ItemRef.FullName.SetValue(ik.ItemName)
                        End If
                        .Quantity.SetValue(ik.Qty)
                    End With

                    'Add desc to if need to
                    If Not String.IsNullOrEmpty(ik.SLN) Then
                        s = ik.SLN
                        ' Scan text longer than 4095 characters is split over several
                        ' description-only lines. For example, 9000 characters become lines of
                        ' 4095, 4095 and 810.
                        While s.Length > 4095
                            With .ORInvoiceLineAddList.Append().InvoiceLineAdd
                                .Desc.SetValue(s.Substring(0, 4095))
                            End With
                            s = s.Substring(4095)
                        End While
                        With .ORInvoiceLineAddList.Append().InvoiceLineAdd
                            .Desc.SetValue(s)
                        End With
                    End If
                Else
                    ' A zero-quantity line is added only if its item is in DiscountItems. A linked
                    ' discount line is given an Amount of 0.01, and an unlinked one only names the
                    ' item.
                    de = qbd.DiscountItems.FindByName(ik.ItemName)
                    If Not (de Is Nothing) Then
                        'apply discount line
                        With .ORInvoiceLineAddList.Append().InvoiceLineAdd
                            If ik.TxnLineID <> "" Then
                                .LinkToTxn.TxnID.SetValue(ik.TxnID)
                                .LinkToTxn.TxnLineID.SetValue(ik.TxnLineID)
                                .Amount.SetValue(0.01)
                            Else
                                .ItemRef.FullName.SetValue(ik.ItemName)
                            End If
                        End With
                    End If
                End If
            Next

            If qbd.QBFileInfo(0).XmlMajor >= 4 Then .IncludeRetElementList.Add("TxnID")
        End With

        'Sending Invoice
        Me.Text = "Sending Invoice For SO#: " & so

        Dim res As IMsgSetResponse = Sess.DoRequests(msgsetRequest)
        If res.ResponseList.GetAt(0).StatusCode <> 0 Then
            ' The status message is upper-cased and searched for " TAX ", so tax errors get their
            ' own exception type whatever their case.
            If res.ResponseList.GetAt(0).StatusMessage.ToUpper.Contains(" TAX ") Then
                Throw New InvoiceException(InvoiceException.IExeceptionType.TaxCode, "Could Not Send Invoice for SO #" & so & ":" & vbCrLf & res.ResponseList.GetAt(0).StatusMessage)
            Else
                Throw New InvoiceException(InvoiceException.IExeceptionType.Send, "Could Not Send Invoice for SO #" & so & ":" & vbCrLf & res.ResponseList.GetAt(0).StatusMessage)
            End If
        Else
            allValid = True
            ' Unlinked lines are the scans that went beyond what the order had open. The header
            ' text is added once, before the first such item.
            Dim ilArray() As InvoiceData.ILineRow = CType(IRD.Select("TxnLineID = ''", "Order"), InvoiceData.ILineRow())
            For i As Integer = 0 To ilArray.Length - 1
                il = ilArray(i)
                If il.TxnLineID = "" Then
                    If allValid Then
                        allValid = False
                        errs.Append("An invoice line not connected to the SO#: ")
                        errs.Append(so)
                        errs.Append(" for the items that are over count:")
                        errs.Append(vbCrLf)
                    End If
                    errs.Append("Item: ")
                    errs.Append(il.ItemName)
                    If GetProgKeyStr("Group", False, "ItemFilters") Then
                        If Not il.IsGroupNameNull AndAlso il.GroupName <> "" Then
                            errs.Append(" From Group: ")
                            errs.Append(il.GroupName)
                        End If
                    End If
                    errs.Append(" ")
                    errs.Append(il.Qty)
                    errs.Append(vbCrLf)

                    AddScanDataLine(qbd, txnid, il.ItemName, (-il.Qty), 1)
                End If
            Next i
            If Not allValid Then
                errs.Append("These scans qtys for these items where removed.")
                errs.Append(vbCrLf)
            End If

        End If
    End Sub
#End Region

#Region "Misc helper functions"
    ''' <summary>
    ''' Reading a null column from a typed row throws, so an empty string stands for no scanner
    ''' name. GetCustomer below does the same for the customer.
    ''' </summary>
    Private Function GetWho(ByVal r As UpdateRow) As String
        Try
            Return r.Who
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Private Function GetCustomer(ByVal r As UpdateRow) As String
        Try
            Return r.Entity
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns the account name from the "TxnAccount" key of the "Update" settings; CreateNewTxn
    ''' converts it with CStr.
    ''' </summary>
    Private Function GetAccount() As Object
        Return GetProgKeyStr("TxnAccount", String.Empty, "Update")
    End Function
    ''' <summary>
    ''' Extends the base account list with every Accounts Receivable account, using its number when
    ''' it has one. Status 1 adds nothing. Other errors show a message, and the base list is
    ''' returned anyway.
    ''' </summary>
    Public Overrides Function GetAccountList(ByVal QBD As QBData) As List(Of AccountBaseClass.Account)
        Dim ale As IAccountRetList
        Dim acct As String
        Dim li As List(Of AccountBaseClass.Account)
        Dim AccountNumber As String

        li = MyBase.GetAccountList(QBD)

        'Create the message set request object
        Show()
        Me.Text = "Getting AR Accounts"

        Dim msgSetRequest As IMsgSetRequest = Sess.CreateMsgSetRequest(QBD.QBFileInfo(0).Country, QBD.QBFileInfo(0).XmlMajor, QBD.QBFileInfo(0).XmlMinor)
        With msgSetRequest.AppendAccountQueryRq
            .ORAccountListQuery.AccountListFilter.AccountTypeList.Add(ENAccountType.atAccountsReceivable)
            .IncludeRetElementList.Add("FullName")
            .IncludeRetElementList.Add("AccountNumber")
        End With

        Dim msgSetResponse As IMsgSetResponse = Sess.DoRequests(msgSetRequest)
        If msgSetResponse.ResponseList.GetAt(0).StatusCode <> 0 Then
            If msgSetResponse.ResponseList.GetAt(0).StatusCode <> 1 Then
                ' TopMost is turned off around the message box so this form cannot cover it, then
                ' turned back on.
                TopMost = False
                MsgBox("Error Getting Accounts:" & vbCrLf & msgSetResponse.ResponseList.GetAt(0).StatusMessage, MsgBoxStyle.Critical, ProgramName)
                TopMost = True
            End If
        Else
            ale = msgSetResponse.ResponseList.GetAt(0).Detail
            For i As Integer = 0 To ale.Count - 1
                With ale.GetAt(i)
                    acct = .FullName.GetValue
                    Me.Text = "Getting Account" & vbCrLf & acct
                    If Not .AccountNumber Is Nothing Then AccountNumber = .AccountNumber.GetValue Else AccountNumber = String.Empty
                    li.Add(New AccountBaseClass.Account(acct, AccountNumber))
                End With
            Next
        End If

        Hide()

        Return li
    End Function
    Public Overrides ReadOnly Property TxnNeedsAccount() As Boolean
        Get
            Return True
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Carries a category with the message. In CreateNewTxn any InvoiceException only adds its
    ''' Message to the error report and keeps that run's scan rows.
    ''' </summary>
    Public Class InvoiceException
        Inherits Exception

        Private m_type As IExeceptionType
        Public ReadOnly Property Type() As IExeceptionType
            Get
                Return m_type
            End Get
        End Property

        Public Sub New(ByVal type As IExeceptionType, ByVal msg As String)
            MyBase.New(msg)
            m_type = type
        End Sub

        Public Enum IExeceptionType As Byte
            Create = 0
            Customer = 1
            Send = 2
            TaxCode = 3
        End Enum
    End Class
End Class
