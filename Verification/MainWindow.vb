Imports QBAccountBase

Namespace Verification

    ''' <summary>
    ''' The program's main window: loads transactions by date or ref number, lists them and their
    ''' lines under the part's captions, prints them, shows one in QuickBooks and opens the help.
    ''' </summary>
    Partial Public Class MainWindow
        Inherits Form

        ''' <summary>
        ''' The part that supplies captions, the QuickBooks queries, print menus, help and posting.
        ''' Each of these depends on whether the window shows purchase orders, sales orders or
        ''' invoices.
        ''' </summary>
        Private ReadOnly m_base As QBBaseClass
        Public ReadOnly QBD As QBData
        Public ReadOnly Transactions As New DataGridView
        Public ReadOnly Lines As New DataGridView
        Public ReadOnly FromDate As New DateTimePicker
        Public ReadOnly ToDate As New DateTimePicker
        Public ReadOnly FromRefN As New TextBox
        Public ReadOnly ToRefN As New TextBox
        Public ReadOnly PrintMenu As New ToolStripMenuItem("&Print")
        Private ReadOnly m_txnView As DataView
        Private ReadOnly m_lineView As DataView

        Public Sub New(ByVal base As QBBaseClass, ByVal qbd As QBData)
            m_base = base
            Me.QBD = qbd
            Text = base.ProgramName & " " & Globals.Version
            ClientSize = New Size(900, 600)
            ' All current transactions sorted by RefN. AllTxns and the "All" print items use this
            ' order.
            m_txnView = New DataView(qbd.Transaction, "", "RefN", DataViewRowState.CurrentRows)
            ' The line view starts with a filter that matches no line with a real TxnID. ShowLines
            ' narrows it to the selected transaction.
            m_lineView = New DataView(qbd.TxnLine, "TxnID = ''", "", DataViewRowState.CurrentRows)

            Dim menu As New MenuStrip
            Dim file As New ToolStripMenuItem("&File")
            file.DropDownItems.Add("&Options...", Nothing, AddressOf Options_Click)
            file.DropDownItems.Add("E&xit", Nothing, AddressOf Exit_Click)
            Dim txn As New ToolStripMenuItem("&" & base.TxnLong)
            txn.DropDownItems.Add("&Show in QuickBooks", Nothing, AddressOf ShowSelected)
            ' The part fills PrintMenu with items routed to PrintClick. PrintClick relies on each
            ' item's Text and Tag.
            base.SetUpPrintMenus(PrintMenu, AddressOf PrintClick)
            Dim help As New ToolStripMenuItem("&Help")
            Dim helpItem As New ToolStripMenuItem(base.ProgramName & " &Help", Nothing, AddressOf Help_Click)
            helpItem.ShortcutKeys = Keys.F1
            help.DropDownItems.Add(helpItem)
            ' HandheldMenu must run after QBD is assigned above, because it reads QBFileInfo.
            menu.Items.AddRange(New ToolStripItem() {file, txn, PrintMenu, HandheldMenu(), help})

            Dim bar As New FlowLayoutPanel
            bar.Dock = DockStyle.Top
            bar.AutoSize = True
            ' The date range defaults to the last 30 days, ending today.
            FromDate.Value = Today.AddDays(-30)
            FromDate.Width = 110
            ToDate.Width = 110
            FromDate.Format = DateTimePickerFormat.Short
            ToDate.Format = DateTimePickerFormat.Short
            Dim byDate As New Button
            byDate.Text = "Get by Date"
            byDate.AutoSize = True
            AddHandler byDate.Click, AddressOf ByDate_Click
            Dim byRefN As New Button
            byRefN.Text = "Get by Ref #"
            byRefN.AutoSize = True
            AddHandler byRefN.Click, AddressOf ByRefN_Click
            ' Captions come from the part, so the ref-number label reads, for example, its short
            ' transaction name followed by "# from".
            bar.Controls.AddRange(New Control() {Caption("Modified from"), FromDate, Caption("to"), ToDate, byDate,
                                                 Caption(base.TxnShort & " # from"), FromRefN, Caption("to"), ToRefN, byRefN})

            ' With AutoGenerateColumns off, only the columns added below are shown, each bound by
            ' its DataPropertyName to a column of the view.
            SetUpGrid(Transactions, m_txnView)
            AddColumn(Transactions, "RefN", base.TxnShort & " #")
            AddColumn(Transactions, "Name", base.Entity)
            AddColumn(Transactions, "DDate", base.Date)
            AddColumn(Transactions, "Address1", base.Address1 & " Address")
            AddColumn(Transactions, "Address2", base.Address2 & " Address")
            ' The PO and Closed columns exist only for parts that have those fields.
            If base.HasPON Then AddColumn(Transactions, "PON", "PO #")
            If base.ShowClosed Then AddColumn(Transactions, "IsClosed", "Closed")
            AddColumn(Transactions, "ItemCount", "Items")
            AddColumn(Transactions, "TotalAmount", "Total")
            AddColumn(Transactions, "Status", "Status")
            AddHandler Transactions.SelectionChanged, AddressOf Transactions_SelectionChanged

            SetUpGrid(Lines, m_lineView)
            AddColumn(Lines, "Name", "Item")
            AddColumn(Lines, "Description", "Description")
            AddColumn(Lines, "Unit", "Unit")
            AddColumn(Lines, "LineQty", "Qty")
            AddColumn(Lines, "PrevQty", base.Completed)
            AddColumn(Lines, "RemQty", "Remaining")
            AddColumn(Lines, "ScanQty", "Counted")
            AddColumn(Lines, "Location", "Location")
            AddColumn(Lines, "Barcode", "Barcode")

            Dim split As New SplitContainer
            split.Dock = DockStyle.Fill
            split.Orientation = Orientation.Horizontal
            split.Panel1.Controls.Add(Transactions)
            split.Panel2.Controls.Add(Lines)
            ' The controls are added fill first, then bar, then menu. Because docking lays out the
            ' last added first, the menu sits at the very top, the bar below it, and the split
            ' fills the rest.
            Controls.Add(split)
            Controls.Add(bar)
            Controls.Add(menu)
            MainMenuStrip = menu
            ' Kept counts are restored here, but they appear on lines only once a load runs
            ' ShowCounts.
            LoadKept()
        End Sub

        ''' <summary>
        ''' The top padding of 6 lines the label up with the text boxes and buttons beside it in a
        ''' flow panel. OptionsDialog uses it too.
        ''' </summary>
        Friend Shared Function Caption(ByVal text As String) As Label
            Dim l As New Label
            l.Text = text
            l.AutoSize = True
            l.Padding = New Padding(0, 6, 0, 0)
            Return l
        End Function

        ''' <summary>
        ''' Grids are read-only and select whole rows, so SelectedTxns can read every selected row's
        ''' bound transaction.
        ''' </summary>
        Private Shared Sub SetUpGrid(ByVal g As DataGridView, ByVal view As DataView)
            g.Dock = DockStyle.Fill
            g.AutoGenerateColumns = False
            g.ReadOnly = True
            g.AllowUserToAddRows = False
            g.AllowUserToDeleteRows = False
            g.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            g.DataSource = view
        End Sub

        Private Shared Sub AddColumn(ByVal g As DataGridView, ByVal column As String, ByVal header As String)
            Dim c As New DataGridViewTextBoxColumn
            c.DataPropertyName = column
            c.HeaderText = header
            c.Name = column
            g.Columns.Add(c)
        End Sub

        Private Sub Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Close()
        End Sub

        Private Sub Options_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Using d As New OptionsDialog(m_base)
                d.ShowDialog(Me)
            End Using
        End Sub

        Private Sub Help_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            m_base.ShowHelp(Me, "Main")
        End Sub

        Private Sub ByDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' Only the date parts are passed, so the time of day on the pickers has no effect on
            ' the range.
            LoadByDate(FromDate.Value.Date, ToDate.Value.Date)
        End Sub

        Private Sub ByRefN_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' Ref numbers are trimmed; when both are empty, the part loads all transactions.
            LoadByRefN(FromRefN.Text.Trim, ToRefN.Text.Trim)
        End Sub

        ''' <summary>Loads the transactions modified in the range in place of those loaded.</summary>
        Public Sub LoadByDate(ByVal FromDate As Date, ByVal ToDate As Date)
            ' Only the loaded transactions and lines are cleared; kept counts and details stay in
            ' QBD across loads.
            ClearLoaded()
            m_base.GetTxns(FromDate, ToDate, QBD)
            AfterLoad()
        End Sub

        ''' <summary>Loads a ref number range, one ref number, or with both empty all transactions.</summary>
        Public Sub LoadByRefN(ByVal FromRefN As String, ByVal ToRefN As String)
            ClearLoaded()
            m_base.GetTxns(FromRefN, ToRefN, QBD)
            AfterLoad()
        End Sub

        Private Sub ClearLoaded()
            QBD.TxnLine.Clear()
            QBD.Transaction.Clear()
        End Sub

        ''' <summary>Marks the transactions whose scanned lines need nothing more.</summary>
        Private Sub AfterLoad()
            For Each t As QBData.TransactionRow In QBD.Transaction.Select()
                Dim open As Integer = QBD.TxnLine.Select("TxnID = '" & t.TxnID.Replace("'", "''") & "' AND Status <> " & CInt(StatusType.Fix) & " AND RemQty > 0").Length
                ' A transaction with no non-Fix line still remaining, including one with no such
                ' lines at all, gets the part's completed status. Every other transaction gets an
                ' empty status, so statuses from Send or Receive do not survive a reload.
                If open = 0 Then t.Status = m_base.CompletedInFull Else t.Status = String.Empty
            Next
            ' The first row is selected when nothing is, so its lines show at once.
            If Transactions.Rows.Count > 0 AndAlso Transactions.SelectedRows.Count = 0 Then Transactions.Rows(0).Selected = True
            ShowCounts()
            ShowLines()
        End Sub

        Private Sub Transactions_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ShowLines()
        End Sub

        Private Sub ShowLines()
            Dim sel As List(Of QBData.TransactionRow) = SelectedTxns()
            If sel.Count = 0 Then
                m_lineView.RowFilter = "TxnID = ''"
            Else
                ' With several transactions selected, only the first in SelectedRows order has its
                ' lines shown.
                m_lineView.RowFilter = "TxnID = '" & sel(0).TxnID.Replace("'", "''") & "'"
            End If
        End Sub

        ''' <summary>The transactions as listed.</summary>
        Public Function AllTxns() As List(Of QBData.TransactionRow)
            Dim l As New List(Of QBData.TransactionRow)
            ' The rows come in the view's RefN order, not the grid's selection.
            For Each v As DataRowView In m_txnView
                l.Add(CType(v.Row, QBData.TransactionRow))
            Next
            Return l
        End Function

        ''' <summary>The selected transactions, or the current one.</summary>
        Public Function SelectedTxns() As List(Of QBData.TransactionRow)
            Dim l As New List(Of QBData.TransactionRow)
            For Each r As DataGridViewRow In Transactions.SelectedRows
                l.Add(CType(CType(r.DataBoundItem, DataRowView).Row, QBData.TransactionRow))
            Next
            ' When no whole row is selected, the current row stands in, so menu actions still act
            ' on the transaction under the cursor.
            If l.Count = 0 AndAlso Transactions.CurrentRow IsNot Nothing AndAlso Transactions.CurrentRow.DataBoundItem IsNot Nothing Then
                l.Add(CType(CType(Transactions.CurrentRow.DataBoundItem, DataRowView).Row, QBData.TransactionRow))
            End If
            Return l
        End Function

        ''' <summary>Prints the listed ("All ...") or the selected transactions in the menu's layout.</summary>
        Private Sub PrintClick(ByVal sender As Object, ByVal e As EventArgs)
            Dim mi As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            Dim rows As List(Of QBData.TransactionRow)
            ' The menu text chooses the rows: items starting with "All" print every listed
            ' transaction, and the others print the selection.
            If mi.Text.StartsWith("All") Then rows = AllTxns() Else rows = SelectedTxns()
            If rows.Count = 0 Then
                MsgBox("No " & m_base.TxnLong & " to print.", MsgBoxStyle.Information, m_base.ProgramName)
                Exit Sub
            End If
            ' The item's Tag, set by the part's SetUpPrintMenus, gives the layout, and its text
            ' goes along with it.
            Using doc As New TxnPrintDocument(m_base, QBD, rows, CType(mi.Tag, MenuModeType), mi.Text)
                Using dlg As New PrintPreviewWindow(doc)
                    dlg.ShowDialog(Me)
                End Using
            End Using
        End Sub

        Private Sub ShowSelected(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim sel As List(Of QBData.TransactionRow) = SelectedTxns()
            ' Only the first selected transaction is shown in QuickBooks.
            If sel.Count > 0 Then m_base.ShowInQuickBooks(sel(0).TxnID, QBD)
        End Sub
    End Class

    ''' <summary>
    ''' The settings that the parts read: a group listed and posted as one line (ItemFilters/Group), the
    ''' item custom fields whose values fill Location and Barcode (CustomFields), and a to-do when a post
    ''' fails (Update/TaxErrorToDo). OK saves them.
    ''' </summary>
    Public Class OptionsDialog
        Inherits Form

        Private ReadOnly m_base As QBBaseClass
        Public ReadOnly Group As New CheckBox
        Public ReadOnly Location As New TextBox
        Public ReadOnly Barcode As New TextBox
        Public ReadOnly TaxErrorToDo As New CheckBox
        Public ReadOnly OK As New Button

        Public Sub New(ByVal base As QBBaseClass)
            m_base = base
            Text = base.ProgramName & " Options"
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            AutoSize = True
            AutoSizeMode = AutoSizeMode.GrowAndShrink
            Group.Text = "List and post a group as one line"
            Group.AutoSize = True
            ' The defaults apply until OK is first pressed: Group is off and the to-do on a failed
            ' post is on.
            Group.Checked = CBool(base.GetProgKeyStr("Group", False, "ItemFilters"))
            Location.Text = base.GetProgKeyStr("Location", "", "CustomFields")
            Barcode.Text = base.GetProgKeyStr("Barcode", "", "CustomFields")
            TaxErrorToDo.Text = "Write a To Do when a post fails"
            TaxErrorToDo.AutoSize = True
            TaxErrorToDo.Checked = CBool(base.GetProgKeyStr("TaxErrorToDo", True, "Update"))
            OK.Text = "OK"
            ' The OK button's DialogResult closes the dialog after OK_Click has saved. Closing any
            ' other way saves nothing.
            OK.DialogResult = DialogResult.OK
            AddHandler OK.Click, AddressOf OK_Click
            Dim panel As New FlowLayoutPanel
            panel.FlowDirection = FlowDirection.TopDown
            panel.AutoSize = True
            panel.Controls.AddRange(New Control() {Group, MainWindow.Caption("Location custom field"), Location,
                                                   MainWindow.Caption("Barcode custom field"), Barcode, TaxErrorToDo, OK})
            Controls.Add(panel)
            AcceptButton = OK
        End Sub

        Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' Booleans are stored as the text True or False, which CBool reads back when the
            ' dialog opens.
            m_base.SaveProgKeyStr("Group", CStr(Group.Checked), "ItemFilters")
            ' Field names are trimmed before saving, so stray spaces typed around them are never
            ' stored.
            m_base.SaveProgKeyStr("Location", Location.Text.Trim, "CustomFields")
            m_base.SaveProgKeyStr("Barcode", Barcode.Text.Trim, "CustomFields")
            m_base.SaveProgKeyStr("TaxErrorToDo", CStr(TaxErrorToDo.Checked), "Update")
        End Sub
    End Class

End Namespace
