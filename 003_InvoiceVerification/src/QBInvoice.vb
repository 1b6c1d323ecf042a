' Fetches invoices from the company file through the base class's QBFC session and loads them into
' the shared QBData tables. Either QueryTxns override runs two passes: a light query stores only
' TxnID and RefNumber as Transaction rows, then GetInvoiceDetail re-queries those IDs in blocks of
' up to 50. ParseInvoiceDetail fills each header, and the GetLine overloads create or merge one
' TxnLine row per item name. UpdateLineItemDetails refreshes reference, customer and class on
' saved LineDetailData rows, resending its query while TxnDeleted reports a deleted transaction.
' The remaining overrides supply labels, print menus and help resources to the base form.
Imports QBAccountBase
Imports Verification
Imports Interop.QBFC10
Imports System.Reflection

''' <summary>
''' Invoice form for the shared verification code; every request set it builds takes its country and
''' XML version from QBD.QBFileInfo(0).
''' </summary>
Public Class QBInvoice

#Region " Overrides "
    ''' <summary>
    ''' Fixed type code 1 handed to the base class for invoices.
    ''' </summary>
    Public Overrides ReadOnly Property TxnType() As Integer
        Get
            Return 1
        End Get
    End Property
    Public Overrides ReadOnly Property TxnLong() As String
        Get
            Return "Invoice"
        End Get
    End Property
    Public Overrides ReadOnly Property TxnShort() As String
        Get
            Return "Invoice"
        End Get
    End Property
    ''' <summary>
    ''' The date column is labelled as the ship date, and ParseInvoiceDetail stores the invoice's
    ''' ShipDate in DDate.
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
    ''' <summary>
    ''' Both completion labels read "Filled".
    ''' </summary>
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
    ''' <summary>
    ''' ParseInvoiceDetail sets IsClosed to False on every invoice header it fills.
    ''' </summary>
    Public Overrides ReadOnly Property ShowClosed() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property ProgramName() As String
        Get
            Return "SmartScan Invoice Verification"
        End Get
    End Property
    ''' <summary>
    ''' ParseInvoiceDetail copies PONumber into hr.PON when the invoice has one.
    ''' </summary>
    Public Overrides ReadOnly Property HasPON() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Both QueryTxns overloads pass straight to the matching GetInvoices overload, which fills
    ''' QBD.Transaction and then QBD.TxnLine.
    ''' </summary>
    Protected Overrides Sub QueryTxns(ByVal FromDate As Date, ByVal ToDate As Date, ByRef QBD As Verification.QBData)
        Me.GetInvoices(FromDate, ToDate, QBD)
    End Sub
    Protected Overrides Sub QueryTxns(ByVal FromRefN As String, ByVal ToRefN As String, ByRef QBD As Verification.QBData)
        Me.GetInvoices(FromRefN, ToRefN, QBD)
    End Sub
#End Region

    ''' <summary>
    ''' First pass by date: adds one Transaction row per invoice modified between FromDate and
    ''' ToDate, holding only TxnID and RefN, then hands the table to GetInvoiceDetail for the full
    ''' data. The form stays shown as a progress window until the end.
    ''' </summary>
    Private Sub GetInvoices(ByVal FromDate As Date, ByVal ToDate As Date, ByRef QBD As Verification.QBData)
        Me.Show()
        Me.Text = "Getting Invoices"

        Dim i As Integer

        ' The request set uses the open file's country and qbXML version so the appended query
        ' matches what that file accepts.
        Dim req As IMsgSetRequest = MyBase.Sess.CreateMsgSetRequest(QBD.QBFileInfo(0).Country, QBD.QBFileInfo(0).XmlMajor, QBD.QBFileInfo(0).XmlMinor)

        With req.AppendInvoiceQueryRq()
            ' The filter is on modification time, not on the invoice date, so an older invoice
            ' edited inside the range is included.
            .ORInvoiceQuery.InvoiceFilter.ORDateRangeFilter.ModifiedDateRangeFilter.FromModifiedDate.SetValue(FromDate, True)
            .ORInvoiceQuery.InvoiceFilter.ORDateRangeFilter.ModifiedDateRangeFilter.ToModifiedDate.SetValue(ToDate, True)
            ' IncludeRetElementList trims the response to the named elements; it is added only for
            ' XML major version 4 or above, and without it the full invoice is returned.
            If QBD.QBFileInfo(0).XmlMajor >= 4 Then
                .IncludeRetElementList.Add("TxnID")
                .IncludeRetElementList.Add("RefNumber")
            End If
        End With

        Dim res As IMsgSetResponse = MyBase.Sess.DoRequests(req)

        ' Status 0 means results, status 1 is the no-match case and only shows a message, and any
        ' other code shows the session's StatusMessage. In every case execution goes on to ZeroPad
        ' and GetInvoiceDetail, which works on whatever rows QBD.Transaction holds.
        With res.ResponseList.GetAt(0)
            If Not .StatusCode = 0 Then
                If Not .StatusCode = 1 Then
                    Me.Hide()
                    MsgBox("Error Getting Invoices:" & vbCrLf & .StatusMessage, MsgBoxStyle.Critical, base.ProgramName)
                Else
                    MsgBox("No Invoices Found In Date Range", MsgBoxStyle.Critical, base.ProgramName)
                End If
            Else
                Dim Rets As IInvoiceRetList = .Detail

                For i = 0 To Rets.Count - 1
                    Dim Row As QBData.TransactionRow = QBD.Transaction.NewTransactionRow()
                    With Rets.GetAt(i)
                        Row.TxnID = .TxnID.GetValue
                        ' RefNumber is optional on an invoice, so a missing one is stored as an
                        ' empty string rather than left unset.
                        If Not .RefNumber Is Nothing Then
                            Row.RefN = .RefNumber.GetValue
                        Else
                            Row.RefN = String.Empty
                        End If
                    End With
                    QBD.Transaction.AddTransactionRow(Row)
                Next

            End If
        End With

        ' Runs on the RefN column of the Transaction table after all rows are added and before the
        ' detail pass.
        ZeroPad(QBD, "Transaction", "RefN")

        ' The detail pass uses the TxnIDs just stored.
        Me.GetInvoiceDetail(QBD)

        Me.Hide()
    End Sub

    ''' <summary>
    ''' First pass by reference number; it matches the date version except for the filter built
    ''' below and the wording of the no-match message.
    ''' </summary>
    Private Sub GetInvoices(ByVal FromRefN As String, ByVal ToRefN As String, ByRef QBD As Verification.QBData)
        Me.Show()
        Me.Text = "Getting Invoices"

        Dim i As Integer

        Dim req As IMsgSetRequest = MyBase.Sess.CreateMsgSetRequest(QBD.QBFileInfo(0).Country, QBD.QBFileInfo(0).XmlMajor, QBD.QBFileInfo(0).XmlMinor)

        With req.AppendInvoiceQueryRq()
            ' With both bounds a range filter is used; with only one, that number goes into
            ' RefNumberList as an exact match; with neither, no reference filter is added.
            ' Example: FromRefN "1001" with ToRefN empty asks for invoice 1001 only.
            If Not String.IsNullOrEmpty(FromRefN) Then
                If Not String.IsNullOrEmpty(ToRefN) Then
                    .ORInvoiceQuery.InvoiceFilter.ORRefNumberFilter.RefNumberRangeFilter.FromRefNumber.SetValue(FromRefN)
                    .ORInvoiceQuery.InvoiceFilter.ORRefNumberFilter.RefNumberRangeFilter.ToRefNumber.SetValue(ToRefN)
                Else
                    .ORInvoiceQuery.RefNumberList.Add(FromRefN)
                End If
            ElseIf Not String.IsNullOrEmpty(ToRefN) Then
                .ORInvoiceQuery.RefNumberList.Add(ToRefN)
            End If
            If QBD.QBFileInfo(0).XmlMajor >= 4 Then
                .IncludeRetElementList.Add("TxnID")
                .IncludeRetElementList.Add("RefNumber")
            End If
        End With

        Dim res As IMsgSetResponse = MyBase.Sess.DoRequests(req)

        With res.ResponseList.GetAt(0)
            If Not .StatusCode = 0 Then
                If Not .StatusCode = 1 Then
                    Me.Hide()
                    MsgBox("Error Getting Invoices:" & vbCrLf & .StatusMessage, MsgBoxStyle.Critical, base.ProgramName)
                Else
                    MsgBox("No Invoices Found In Range", MsgBoxStyle.Critical, base.ProgramName)
                End If
            Else
                Dim Rets As IInvoiceRetList = .Detail

                For i = 0 To Rets.Count - 1
                    Dim Row As QBData.TransactionRow = QBD.Transaction.NewTransactionRow()
                    With Rets.GetAt(i)
                        Row.TxnID = .TxnID.GetValue
                        If Not .RefNumber Is Nothing Then
                            Row.RefN = .RefNumber.GetValue
                        Else
                            Row.RefN = String.Empty
                        End If
                    End With
                    QBD.Transaction.AddTransactionRow(Row)
                Next

            End If
        End With

        ZeroPad(QBD, "Transaction", "RefN")

        Me.GetInvoiceDetail(QBD)

        Me.Hide()
    End Sub

    ''' <summary>
    ''' Second pass: walks QBD.Transaction in blocks of up to 50 TxnIDs, sends one invoice query per
    ''' block with line items and custom fields, and passes each returned invoice to
    ''' ParseInvoiceDetail. The index i is shared by the Do loop and the inner For, so after each
    ''' block it points at the first row not yet requested.
    ''' </summary>
    Private Sub GetInvoiceDetail(ByRef QBD As QBData)
        Dim i As Integer = 0
        Dim str As String = String.Empty
        ' One request set is made up front and emptied by ClearRequests at the top of each block,
        ' so only the current block's query is sent.
        Dim req As IMsgSetRequest = MyBase.Sess.CreateMsgSetRequest(QBD.QBFileInfo(0).Country, QBD.QBFileInfo(0).XmlMajor, QBD.QBFileInfo(0).XmlMinor)
        Dim res As IMsgSetResponse = Nothing
        Do While i < QBD.Transaction.Rows.Count
            req.ClearRequests()

            With req.AppendInvoiceQueryRq
                ' OwnerID 0 asks for public custom fields, which arrive in DataExtRetList and are
                ' read by GetCustomField and GetItemCustomField.
                .OwnerIDList.Add(0)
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
                    .IncludeRetElementList.Add("CustomerMsgRef")
                    .IncludeRetElementList.Add("Memo")
                    .IncludeRetElementList.Add("IsToBePrinted")
                    .IncludeRetElementList.Add("PONumber")
                    .IncludeRetElementList.Add("InvoiceLineRet")
                    .IncludeRetElementList.Add("InvoiceLineGroupRet")
                    .IncludeRetElementList.Add("DataExtRet")
                End If
                ' IncludeLineItems makes the response carry ORInvoiceLineRetList, which
                ' ParseInvoiceDetail walks to build lines.
                .IncludeLineItems.SetValue(True)

                ' str starts as the first RefN of the block for the progress caption; if the read
                ' fails it keeps the previous block's text.
                Try
                    str = QBD.Transaction(i).RefN
                Catch ex As Exception
                    'do nothing if error happens, just leave str alone
                End Try

                ' The loop stops at the next multiple of 50 once at least one ID is listed, so
                ' blocks line up on row numbers. Example: 120 rows give blocks 0 to 49, 50 to 99
                ' and 100 to 119, and i ends at 120, which ends the Do loop.
                For i = i To QBD.Transaction.Rows.Count - 1
                    If (i Mod 50 = 0) AndAlso (.ORInvoiceQuery.TxnIDList.Count > 0) Then
                        Exit For
                    End If
                    .ORInvoiceQuery.TxnIDList.Add(QBD.Transaction.Item(i).TxnID)
                Next
            End With

            Try
                ' i - 1 is the last row placed in this block, giving a caption such as "1001 to
                ' 1050".
                str = str & " to " & QBD.Transaction.Item(i - 1).RefN
            Catch ex As Exception
                'do nothing if error happens, just leave str alone
            End Try
            Me.Text = "Getting Detail for Invoices" & vbCrLf & str

            res = MyBase.Sess.DoRequests(req)

            With res.ResponseList.GetAt(0)
                ' Status 1 falls through and the next block is requested; any other nonzero code
                ' stops the whole pass.
                If .StatusCode = 0 Then
                    For i2 As Integer = 0 To CInt(.Detail.Count - 1)
                        ParseInvoiceDetail(QBD, .Detail.GetAt(i2))
                    Next
                ElseIf Not .StatusCode = 1 Then
                    Me.Hide()
                    MsgBox("Error Getting Invoices:" & vbCrLf & .StatusMessage, MsgBoxStyle.Critical, base.ProgramName)
                    Me.Show()
                    Me.Text = "Clearing Up Errors"
                    ' On error every Transaction and TxnLine row is deleted, walking backwards so
                    ' removed rows do not shift indexes still to visit, and the remaining blocks
                    ' are not requested.
                    For i = QBD.Transaction.Rows.Count - 1 To 0 Step -1
                        QBD.Transaction.Item(i).Delete()
                    Next
                    For i = QBD.TxnLine.Rows.Count - 1 To 0 Step -1
                        QBD.TxnLine.Item(i).Delete()
                    Next
                    Exit Sub
                End If
            End With
        Loop

    End Sub

    ''' <summary>
    ''' Copies one detailed invoice onto the Transaction row with its TxnID, then builds its lines.
    ''' ItemCount and TotalAmount are reset to 0 here and rebuilt by the GetLine calls, so they
    ''' cover only this invoice's lines.
    ''' </summary>
    Private Sub ParseInvoiceDetail(ByRef QBD As QBData, ByVal ret As IInvoiceRet)
        Dim hr As QBData.TransactionRow = Nothing
        Try
            ' Select returns the rows whose TxnID matches; the first one is used as this invoice's
            ' header row.
            hr = CType(QBD.Transaction.Select("TxnID = '" & ret.TxnID.GetValue & "'")(0), QBData.TransactionRow)
        Catch ex As Exception
        End Try
        Me.Text = "Getting Detail for Invoice:" & vbCrLf & hr.RefN
        With ret
            ' Optional references are checked for Nothing at both levels, so a missing customer,
            ' class, ship method or message leaves that column as it was.
            If Not .CustomerRef Is Nothing Then
                If Not .CustomerRef.FullName Is Nothing Then
                    hr.Name = .CustomerRef.FullName.GetValue
                End If
            End If
            If Not .ClassRef Is Nothing Then
                If Not .ClassRef.FullName Is Nothing Then
                    hr._Class = .ClassRef.FullName.GetValue
                End If
            End If
            hr.ModDate = .TimeModified.GetValue
            If Not .ShipDate Is Nothing Then
                hr.DDate = .ShipDate.GetValue
            End If
            If Not .DueDate Is Nothing Then
                hr.DueDate = .DueDate.GetValue
            End If
            ' The Boolean picks the address slot: True goes with the billing address, False with
            ' the shipping address, both using the file's country.
            Me.SetAddress(True, hr, .BillAddress, QBD.QBFileInfo(0).Country)
            Me.SetAddress(False, hr, .ShipAddress, QBD.QBFileInfo(0).Country)
            If Not .ShipMethodRef Is Nothing Then
                If Not .ShipMethodRef.FullName Is Nothing Then
                    hr.ShipMethod = .ShipMethodRef.FullName.GetValue
                End If
            End If
            If Not .Memo Is Nothing Then
                hr.Memo = .Memo.GetValue
            End If
            If Not .CustomerMsgRef Is Nothing Then
                If Not .CustomerMsgRef.FullName Is Nothing Then
                    hr.Msg = .CustomerMsgRef.FullName.GetValue
                End If
            End If
            If Not .IsToBePrinted Is Nothing Then
                hr.IsToBePrinted = .IsToBePrinted.GetValue
            End If
            hr.IsClosed = False 'invoices have no status
            hr.ItemCount = 0
            hr.TotalAmount = 0
            ' When the invoice has no PONumber the exception is swallowed and PON keeps its
            ' previous value.
            Try
                hr.PON = .PONumber.GetValue
            Catch ex As Exception

            End Try
            Try
                ' Invoice-level custom field "Other", read from the data extensions returned
                ' because of OwnerID 0.
                hr.Other = Me.GetCustomField(.DataExtRetList, "Other", Nothing)
            Catch ex As Exception
            End Try
            ' Each entry holds either a plain line or a group; the group overload decides whether
            ' to keep the group as one line or expand it.
            If Not .ORInvoiceLineRetList Is Nothing Then
                For i As Integer = 0 To .ORInvoiceLineRetList.Count - 1
                    If .ORInvoiceLineRetList.GetAt(i).InvoiceLineGroupRet Is Nothing Then
                        Me.GetLine(hr, QBD, .ORInvoiceLineRetList.GetAt(i).InvoiceLineRet)
                    Else
                        Me.GetLine(hr, QBD, .ORInvoiceLineRetList.GetAt(i).InvoiceLineGroupRet)
                    End If
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Handles a group line. When the "Group" setting under ItemFilters is true, the group becomes
    ''' or merges into one TxnLine under its group name and its TotalAmount goes to the header;
    ''' otherwise each child line goes through the plain-line overload, which adds its own Amount.
    ''' </summary>
    Private Sub GetLine(ByVal hr As QBData.TransactionRow, ByVal QBD As QBData, ByVal l As IInvoiceLineGroupRet)
        If GetProgKeyStr("Group", False, "ItemFilters") Then  'we are excluding groups
            Dim tr As QBData.TxnLineRow = Nothing
            Dim name As String = String.Empty
            Dim ItemType As String = String.Empty
            Dim UOM As String = String.Empty
            Dim tUnit As String = String.Empty
            Dim tConv As Double = 1
            ' If the group reference cannot be read, the line becomes Non-Scannable with no name.
            Try
                name = l.ItemGroupRef.FullName.GetValue
                ItemType = "Group"
            Catch ex As Exception
                ItemType = "Non-Scannable"
            End Try

            ' An override unit set on the line wins, else the item's set from ItemList; the UOM
            ' row for that set and the line's unit gives abbreviation and ratio. Any failure falls
            ' back to "ea" with ratio 1.
            Try
                If Not l.OverrideUOMSetRef Is Nothing Then
                    UOM = l.OverrideUOMSetRef.FullName.GetValue
                Else
                    UOM = QBD.ItemList.FindByName(name).UOM
                End If
                Dim UOMRow As QBData.UOMRow = QBD.UOM.FindByListIDUnitName(UOM, l.UnitOfMeasure.GetValue)
                tUnit = UOMRow.Abbreviation
                tConv = UOMRow.Ratio
                UOMRow = Nothing
            Catch ex As Exception
                tUnit = "ea"
                tConv = 1
            End Try

            Try
                ' Looks for an existing line with the same TxnID and name, doubling single quotes
                ' so names with apostrophes still form a valid filter; no match leaves tr Nothing.
                tr = CType(QBD.TxnLine.Select("TxnID = '" & hr.TxnID & "' And Name = '" & name.Replace("'", "''") & "'")(0), QBData.TxnLineRow)
            Catch ex As Exception
            End Try

            If Not l.TotalAmount Is Nothing Then
                hr.TotalAmount += l.TotalAmount.GetValue
            End If

            ' An existing scannable row absorbs this line; a Non-Scannable line always gets a row
            ' of its own.
            If Not tr Is Nothing AndAlso Not (ItemType = "Non-Scannable") Then
                ' When the stored unit is no larger than this line's, the quantity is expressed in
                ' the stored unit. Example: stored Conversion 1, this line's ratio 12, no
                ' Quantity: LineQty and ItemCount each rise by 1 * 12 / 1 = 12.
                If tr.Conversion <= tConv Then
                    If l.Quantity Is Nothing Then
                        tr.LineQty += 1 * tConv / tr.Conversion
                        hr.ItemCount += 1 * tConv / tr.Conversion
                    Else
                        tr.LineQty += l.Quantity.GetValue / tr.Conversion
                        hr.ItemCount += l.Quantity.GetValue / tr.Conversion
                    End If
                Else
                    ' Otherwise the stored row is rescaled to this line's smaller unit. Example:
                    ' stored Conversion 12 with LineQty 3, this ratio 1 and Quantity 5: ItemCount
                    ' drops by 3, LineQty becomes 3 * 12 / 1 = 36 then 41, ItemCount gains 41, and
                    ' Conversion becomes 1.
                    hr.ItemCount -= tr.LineQty
                    tr.LineQty = tr.LineQty * tr.Conversion / tConv
                    If l.Quantity Is Nothing Then
                        tr.LineQty += 1
                    Else
                        tr.LineQty += l.Quantity.GetValue / tConv
                    End If
                    hr.ItemCount += tr.LineQty
                    tr.Conversion = tConv
                    tr.Unit = tUnit
                End If
                ' RemQty is recomputed after either branch so it stays LineQty minus PrevQty.
                tr.RemQty = tr.LineQty - tr.PrevQty
            Else
                tr = QBD.TxnLine.NewTxnLineRow
                tr.TxnID = hr.TxnID
                tr.IsClosed = False
                If Not name = "" Then
                    tr.Name = name
                End If
                tr.Type = ItemType
                ' Non-Scannable rows get StatusType.Fix and zero quantities, so they add nothing
                ' to ItemCount.
                If ItemType = "Non-Scannable" Then  'this means group is not in group only mode
                    tr.Status = StatusType.Fix
                    tr.LineQty = 0
                    tr.PrevQty = 0
                    tr.ScanQty = 0
                    tr.RemQty = 0
                    tr.HasSerial = False
                    tr.HasLot = False
                    tr.Unit = tUnit
                    tr.Conversion = tConv
                Else
                    tr.HasSerial = Me.GetItemSerial(QBD, name)
                    tr.HasLot = Me.GetItemLot(QBD, name)
                    ' A line without Quantity counts as 1; otherwise Quantity is divided by the
                    ' unit ratio.
                    If l.Quantity Is Nothing Then
                        tr.LineQty = 1
                        hr.ItemCount += 1
                    Else
                        tr.LineQty = l.Quantity.GetValue / tConv
                        hr.ItemCount += l.Quantity.GetValue / tConv
                    End If
                    tr.PrevQty = 0 'always 0
                    tr.ScanQty = 0
                    tr.RemQty = tr.LineQty - tr.PrevQty
                    tr.Unit = tUnit
                    tr.Conversion = tConv
                End If
                If Not l.Desc Is Nothing Then
                    tr.Description = l.Desc.GetValue
                End If
                Try
                    ' The Location and Barcode field names come from the CustomFields settings;
                    ' each lookup is wrapped so a failure leaves the column unset.
                    tr.Location = Me.GetItemCustomField(l.DataExtRetList, QBD, name, GetProgKeyStr("Location", "", "CustomFields"), name)
                Catch ex As Exception
                End Try
                Try
                    tr.Barcode = Me.GetItemCustomField(l.DataExtRetList, QBD, name, GetProgKeyStr("Barcode", "", "CustomFields"), name)
                Catch ex As Exception
                End Try
                Try
                    tr.Other1 = Me.GetCustomField(l.DataExtRetList, "Other1", Nothing)
                Catch ex As Exception
                End Try
                Try
                    tr.Other2 = Me.GetCustomField(l.DataExtRetList, "Other2", Nothing)
                Catch ex As Exception
                End Try
                QBD.TxnLine.AddTxnLineRow(tr)
            End If
        Else
            ' Expanded mode: each child merges by item name exactly as a top-level line would.
            For i As Integer = 0 To l.InvoiceLineRetList.Count - 1
                Me.GetLine(hr, QBD, l.InvoiceLineRetList.GetAt(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Handles a plain line with the same create-or-merge rules as the group overload, but the item
    ''' type comes from ItemList and the header total uses the line's Amount.
    ''' </summary>
    Private Sub GetLine(ByVal hr As QBData.TransactionRow, ByVal QBD As QBData, ByVal l As IInvoiceLineRet)
        Dim tr As QBData.TxnLineRow = Nothing
        Dim name As String = String.Empty
        Dim ItemType As String = String.Empty
        Dim UOM As String = String.Empty
        Dim tUnit As String = String.Empty
        Dim tConv As Double = 1

        ' If the name cannot be read or is not in ItemList, the line is Non-Scannable in "ea"; a
        ' failure only in the unit lookup keeps the item's type but falls back to "ea" with ratio
        ' 1.
        Try
            name = l.ItemRef.FullName.GetValue
            Dim Item As QBData.ItemListRow = QBD.ItemList.FindByName(name)
            ItemType = Item.Type
            Try
                If Not l.OverrideUOMSetRef Is Nothing Then
                    UOM = l.OverrideUOMSetRef.FullName.GetValue
                Else
                    UOM = Item.UOM
                End If
                Dim UOMRow As QBData.UOMRow = QBD.UOM.FindByListIDUnitName(UOM, l.UnitOfMeasure.GetValue)
                tUnit = UOMRow.Abbreviation
                tConv = UOMRow.Ratio
                UOMRow = Nothing
            Catch ex As Exception
                tUnit = "ea"
                tConv = 1
            End Try
            Item = Nothing
        Catch ex As Exception
            ItemType = "Non-Scannable"
            tUnit = "ea"
            tConv = 1
        End Try

        Try
            tr = CType(QBD.TxnLine.Select("TxnID = '" & hr.TxnID & "' And Name = '" & name.Replace("'", "''") & "'")(0), QBData.TxnLineRow)
        Catch ex As Exception
        End Try

        If Not l.Amount Is Nothing Then
            hr.TotalAmount += l.Amount.GetValue
        End If

        ' Same merge arithmetic as the group overload, with the same worked examples.
        If Not tr Is Nothing AndAlso Not (ItemType = "Non-Scannable") Then
            If tr.Conversion <= tConv Then
                If l.Quantity Is Nothing Then
                    tr.LineQty += 1 * tConv / tr.Conversion
                    hr.ItemCount += 1 * tConv / tr.Conversion
                Else
                    tr.LineQty += l.Quantity.GetValue / tr.Conversion
                    hr.ItemCount += l.Quantity.GetValue / tr.Conversion
                End If
            Else
                hr.ItemCount -= tr.LineQty
                tr.LineQty = tr.LineQty * tr.Conversion / tConv
                If l.Quantity Is Nothing Then
                    tr.LineQty += 1
                Else
                    tr.LineQty += l.Quantity.GetValue / tConv
                End If
                hr.ItemCount += tr.LineQty
                tr.Conversion = tConv
                tr.Unit = tUnit
            End If
            tr.RemQty = tr.LineQty - tr.PrevQty
        Else
            tr = QBD.TxnLine.NewTxnLineRow
            tr.TxnID = hr.TxnID
            tr.IsClosed = False
            If Not name = "" Then
                tr.Name = name
            End If
            tr.Type = ItemType
            If ItemType = "Non-Scannable" Then  'this means group is not in group only mode
                tr.Status = StatusType.Fix
                tr.LineQty = 0
                tr.PrevQty = 0
                tr.ScanQty = 0
                tr.RemQty = 0
                tr.HasSerial = False
                tr.HasLot = False
                tr.Unit = tUnit
                tr.Conversion = tConv
            Else
                tr.HasSerial = Me.GetItemSerial(QBD, name)
                tr.HasLot = Me.GetItemLot(QBD, name)
                If l.Quantity Is Nothing Then
                    tr.LineQty = 1
                    hr.ItemCount += 1
                Else
                    tr.LineQty = l.Quantity.GetValue / tConv
                    hr.ItemCount += l.Quantity.GetValue / tConv
                End If
                tr.PrevQty = 0 'always 0
                tr.ScanQty = 0
                tr.Unit = tUnit
                tr.Conversion = tConv
                tr.RemQty = tr.LineQty - tr.PrevQty
            End If
            If Not l.Desc Is Nothing Then
                tr.Description = l.Desc.GetValue
            End If
            Try
                tr.Location = Me.GetItemCustomField(l.DataExtRetList, QBD, name, GetProgKeyStr("Location", "", "CustomFields"), name)
            Catch ex As Exception
            End Try
            Try
                tr.Barcode = Me.GetItemCustomField(l.DataExtRetList, QBD, name, GetProgKeyStr("Barcode", "", "CustomFields"), name)
            Catch ex As Exception
            End Try
            Try
                tr.Other1 = Me.GetCustomField(l.DataExtRetList, "Other1", Nothing)
            Catch ex As Exception
            End Try
            Try
                tr.Other2 = Me.GetCustomField(l.DataExtRetList, "Other2", Nothing)
            Catch ex As Exception
            End Try
            QBD.TxnLine.AddTxnLineRow(tr)
        End If
    End Sub

    ''' <summary>
    ''' Adds the invoice print entries ahead of the base entries; both pick-list entries use
    ''' MenuModeType.PickList and the packing slip uses PackList.
    ''' </summary>
    Public Overrides Sub SetUpPrintMenus(ByRef Menu As System.Windows.Forms.ToolStripMenuItem, ByVal Handler As System.EventHandler)
        MyBase.AddMenu(Menu, "All Pick Lists", Handler, MenuModeType.PickList)
        MyBase.AddMenu(Menu, "Pick List", Handler, MenuModeType.PickList)
        MyBase.AddMenu(Menu, "Packing Slip", Handler, MenuModeType.PackList)
        MyBase.SetUpPrintMenus(Menu, Handler)
    End Sub

    Protected Overrides ReadOnly Property HelpDataFile() As System.IO.Stream
        Get
            ' Reads the help key list embedded in this assembly; GetManifestResourceStream returns
            ' Nothing if the resource name does not match.
            Return Assembly.GetExecutingAssembly().GetManifestResourceStream("Invoice_Verification.VerificationHelpKeys.txt")
        End Get
    End Property

    Protected Overrides ReadOnly Property HelpFileName() As String
        Get
            Return "Master IV .NET Manual 2006.chm"
        End Get
    End Property

    ''' <summary>
    ''' Retry test for UpdateLineItemDetails. Status 500 is taken as a deleted transaction: the
    ''' TxnID is the text between the first two double quotes of StatusMessage, and every
    ''' LineDetailData row with that ID is flagged TxnDeleted so the next request leaves it out. Any
    ''' other status returns False and ends the retries.
    ''' </summary>
    Private Function TxnDeleted(ByVal res As IResponse, ByVal qbd As QBData) As Boolean
        If res.StatusCode = 500 Then
            Dim TxnID As String = res.StatusMessage.Split(Chr(34))(1)
            Dim rows() As DataRow = qbd.LineDetailData.Select("TxnID = '" & TxnID & "'")
            Dim lr As QBData.LineDetailDataRow
            For Each lr In rows
                Me.Text = "Updating records for" & vbCrLf & _
                                  "Invoice #" & lr.RefN & vbCrLf & _
                                  "deleted from QuickBooks"
                lr.TxnDeleted = True
            Next
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Refreshes RefN, Entity and Class on the given LineDetailData rows from the current invoices.
    ''' The query is rebuilt and resent until TxnDeleted stops finding a deleted transaction, each
    ''' retry leaving out the rows just flagged.
    ''' </summary>
    Protected Overrides Sub UpdateLineItemDetails(ByRef qbd As QBData, ByVal Rows() As Verification.QBData.LineDetailDataRow)
        Me.Show()
        Me.Text = "Updating Line Item Details"

        Dim i, c As Integer
        Dim lastID As String = ""
        Dim req As IMsgSetRequest
        Dim res As IMsgSetResponse
        Do
            req = MyBase.Sess.CreateMsgSetRequest(qbd.QBFileInfo(0).Country, qbd.QBFileInfo(0).XmlMajor, qbd.QBFileInfo(0).XmlMinor)
            With req.AppendInvoiceQueryRq()
                ' lastID only skips an ID equal to the one just added, so each TxnID is listed
                ' once only when equal IDs sit next to each other in Rows; flagged rows are left
                ' out.
                For c = 0 To Rows.Length - 1
                    If Not lastID = Rows(c).TxnID AndAlso Not Rows(c).TxnDeleted Then
                        lastID = Rows(c).TxnID
                        .ORInvoiceQuery.TxnIDList.Add(lastID)
                    End If
                Next
                If qbd.QBFileInfo(0).XmlMajor >= 4 Then
                    .IncludeRetElementList.Add("TxnID")
                    .IncludeRetElementList.Add("RefNumber")
                    .IncludeRetElementList.Add("ClassRef")
                    .IncludeRetElementList.Add("CustomerRef")
                End If
            End With

            res = MyBase.Sess.DoRequests(req)
        Loop While Me.TxnDeleted(res.ResponseList.GetAt(0), qbd)

        Me.Text = "Updating Line Item Details"
        ' Status 1 ends quietly and other errors show the message and return early; on success
        ' every LineDetailData row of each returned invoice is updated, with an empty string for
        ' any field the invoice lacks.
        With res.ResponseList.GetAt(0)
            If Not .StatusCode = 0 Then
                If Not .StatusCode = 1 Then
                    Me.Hide()
                    MsgBox("Error Getting Invoices:" & vbCrLf & .StatusMessage, MsgBoxStyle.Critical, base.ProgramName)
                    Exit Sub
                End If
            Else
                Dim Rets As IInvoiceRetList = .Detail
                For i = 0 To Rets.Count - 1
                    With Rets.GetAt(i)
                        ' Rows is reused for the stored rows of this invoice; reassigning the
                        ' ByVal parameter leaves the caller's array alone.
                        Rows = CType(qbd.LineDetailData.Select("TxnID = '" & .TxnID.GetValue & "'"), QBData.LineDetailDataRow())
                        For c = 0 To Rows.Length - 1
                            Try
                                Rows(c).RefN = .RefNumber.GetValue
                            Catch ex As Exception
                                Rows(c).RefN = ""
                            End Try
                            Try
                                Rows(c).Entity = .CustomerRef.FullName.GetValue
                            Catch ex As Exception
                                Rows(c).Entity = ""
                            End Try
                            Try
                                Rows(c)._Class = .ClassRef.FullName.GetValue
                            Catch ex As Exception
                                Rows(c)._Class = ""
                            End Try
                        Next
                    End With
                Next
            End If
        End With

        Me.Hide()
    End Sub

    ''' <summary>
    ''' CStr of the enum gives its numeric value as text.
    ''' </summary>
    Public Overrides ReadOnly Property TxnPopupType() As String
        Get
            Return CStr(ENTxnDisplayModTxnType.tdmttInvoice)
        End Get
    End Property
End Class
