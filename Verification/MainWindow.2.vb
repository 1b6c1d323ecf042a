Imports System.Text

Namespace Verification

    ''' <summary>
    ''' The rest of MainWindow: the handheld. Send writes the selected transactions as T&lt;RefN&gt;.txt
    ''' into the handheld folder's Imports; Receive moves the files out of its Exports and reads
    ''' their counts (Update) and serial or lot numbers (LineDetailData), which are kept beside the
    ''' program; Refresh Details and Post run the part's UpdateLineItemDetails and CreateNewTxn on them.
    ''' </summary>
    Partial Public Class MainWindow

        ''' <summary>
        ''' Built once, by the constructor while it assembles the menu strip. It runs after QBD is
        ''' assigned, because whether Post is offered depends on the QuickBooks file info already in
        ''' QBD.
        ''' </summary>
        Private Function HandheldMenu() As ToolStripMenuItem
            Dim m As New ToolStripMenuItem("Hand&held")
            m.DropDownItems.Add("&Send to Handheld", Nothing, AddressOf Send_Click)
            m.DropDownItems.Add("&Receive from Handheld", Nothing, AddressOf Receive_Click)
            m.DropDownItems.Add("Refresh &Details", Nothing, AddressOf RefreshDetails_Click)
            ' The first QBFileInfo row's XML major and minor version, narrowed to bytes, are
            ' passed to the part to decide whether it can create new transactions. Without that
            ' there is neither a Post item nor a Choose Account item.
            If m_base.IsCreateNewTxn(CByte(QBD.QBFileInfo(0).XmlMajor), CByte(QBD.QBFileInfo(0).XmlMinor)) Then
                m.DropDownItems.Add("&Post " & m_base.NewTxnName & "s", Nothing, AddressOf Post_Click)
                ' Choose Account is offered only when the part's new transactions need an account,
                ' which is the same test Post makes before it posts.
                If m_base.TxnNeedsAccount Then m.DropDownItems.Add("Choose &Account...", Nothing, AddressOf ChooseAccount_Click)
            End If
            m.DropDownItems.Add("Handheld &Folder...", Nothing, AddressOf ChooseFolder_Click)
            Return m
        End Function

        Private Sub Send_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            SendToHandheld()
        End Sub

        Private Sub Receive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ReceiveFromHandheld()
        End Sub

        Private Sub RefreshDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            RefreshDetails()
        End Sub

        Private Sub Post_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Post()
        End Sub

        Private Sub ChooseAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ChooseAccount()
        End Sub

        Private Sub ChooseFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ChooseFolder()
        End Sub

        ''' <summary>The handheld program's folder (setting Handheld/Path).</summary>
        Public Property HandheldFolder() As String
            Get
                ' The folder is kept in the part's program-key store under the Handheld group. An
                ' empty string means no folder has been chosen yet, and Folder takes that as its
                ' cue to ask.
                Return m_base.GetProgKeyStr("Path", "", "Handheld")
            End Get
            Set(ByVal value As String)
                m_base.SaveProgKeyStr("Path", value, "Handheld")
            End Set
        End Property

        Private Sub ChooseFolder()
            Using d As New FolderBrowserDialog
                d.Description = "The handheld program's folder"
                d.SelectedPath = HandheldFolder
                ' Cancelling the dialog leaves the stored folder unchanged, so it may still be
                ' empty afterwards.
                If d.ShowDialog(Me) = DialogResult.OK Then HandheldFolder = d.SelectedPath
            End Using
        End Sub

        ''' <summary>
        ''' Asks for the folder at most once, and only when none is stored. Send and Receive treat
        ''' an empty result as a cancel and stop.
        ''' </summary>
        Private Function Folder() As String
            If HandheldFolder = String.Empty Then ChooseFolder()
            Return HandheldFolder
        End Function

        ''' <summary>The file beside the program that keeps Update and LineDetailData between runs.</summary>
        Public ReadOnly Property KeptFile() As String
            Get
                ' Saving to this file and reading it back are what make counts and serial or lot
                ' numbers survive from one run to the next.
                Return Path.Combine(Globals.AppPath, "HandheldData.xml")
            End Get
        End Property

        ''' <summary>
        ''' Called last in the constructor. Accepting changes marks the restored rows as unchanged
        ''' rather than added; this also runs when no file exists yet.
        ''' </summary>
        Private Sub LoadKept()
            If File.Exists(KeptFile) Then QBD.ReadXml(KeptFile, XmlReadMode.IgnoreSchema)
            QBD.Update.AcceptChanges()
            QBD.LineDetailData.AcceptChanges()
        End Sub

        Private Sub SaveKept()
            ' Accepting first drops the rows that ReadCounts deleted and clears the added and
            ' modified states, so only current rows are copied and written.
            QBD.Update.AcceptChanges()
            QBD.LineDetailData.AcceptChanges()
            ' Only the two tables are merged into a fresh DataSet with QBD's name. The file
            ' therefore holds nothing of the loaded transactions, and LoadKept can read it back
            ' into QBD by name.
            Using ds As New DataSet(QBD.DataSetName)
                ds.Merge(QBD.Update)
                ds.Merge(QBD.LineDetailData)
                ds.WriteXml(KeptFile)
            End Using
        End Sub

        ''' <summary>
        ''' Tab separates fields and CRLF separates records in the handheld files, so both become
        ''' spaces in any text sent. For example, "A", tab, "B" becomes "A B", and a null column
        ''' gives an empty string.
        ''' </summary>
        Private Shared Function Clean(ByVal r As DataRow, ByVal column As String) As String
            If r.IsNull(column) Then Return String.Empty
            Return CStr(r(column)).Replace(vbTab, " ").Replace(vbCr, " ").Replace(vbLf, " ")
        End Function

        ''' <summary>The handheld's file of the transaction: HD, then a DT line per scannable line.</summary>
        Public Function HandheldFile(ByVal t As QBData.TransactionRow) As String
            ' Lines with status Fix are left out of both the mode and the DT records. Single
            ' quotes in the TxnID are doubled so the id stays one literal in the filter
            ' expression.
            Dim lines() As DataRow = QBD.TxnLine.Select("TxnID = '" & t.TxnID.Replace("'", "''") & "' AND Status <> " & CInt(StatusType.Fix))
            ' Bit 1 is set if any line has serial numbers and bit 2 if any has lot numbers, so one
            ' serial line plus one lot line gives 3. This code never sets bit 4.
            Dim mode As Integer = 0
            For Each l As QBData.TxnLineRow In lines
                If l.HasSerial Then mode = mode Or 1
                If l.HasLot Then mode = mode Or 2
            Next
            Dim sb As New StringBuilder
            Dim tdate As String = String.Empty
            If Not t.IsNull("DDate") Then tdate = t.DDate.ToShortDateString
            ' The HD record holds TxnID, RefN, Name, the short date (empty when DDate is null),
            ' the status Open, the mode and an empty last field. ReadCounts reads fields 1, 2, 3
            ' and 5 of it back.
            sb.Append(String.Join(vbTab, New String() {"HD", Clean(t, "TxnID"), Clean(t, "RefN"), Clean(t, "Name"), tdate, "Open", CStr(mode), ""}) & vbCrLf)
            For Each l As QBData.TxnLineRow In lines
                Dim dsc As String = Clean(l, "Description")
                If dsc.Length > 160 Then dsc = dsc.Substring(0, 160)
                ' Each DT record holds name, barcode, description, location, remaining quantity, a
                ' count of 0, the serial and lot flags, unit, an empty field, the conversion, and
                ' the remaining quantity as an integer. CInt rounds half to even, so 2.5 gives 2.
                ' ReadCounts reads the count from field 6 and the conversion from field 11.
                sb.Append(String.Join(vbTab, New String() {"DT", Clean(l, "Name"), Clean(l, "Barcode"), dsc, Clean(l, "Location"), CStr(l.RemQty), "0",
                                                          CStr(l.HasSerial), CStr(l.HasLot), Clean(l, "Unit"), "", CStr(l.Conversion), CStr(CInt(l.RemQty)), ""}) & vbCrLf)
            Next
            Return sb.ToString
        End Function

        ''' <summary>Writes the selected transactions into the handheld folder's Imports.</summary>
        Public Sub SendToHandheld()
            Dim hh As String = Folder()
            If hh = String.Empty Then Exit Sub
            Dim inbox As String = Path.Combine(hh, "Imports")
            Directory.CreateDirectory(inbox)
            For Each t As QBData.TransactionRow In SelectedTxns()
                ' The name is T plus the ref number, with each character not allowed in a file
                ' name turned into "_". For example, ref 12/3 becomes T12_3.txt. Two ref numbers
                ' that give the same name write to the same file, so the later one replaces the
                ' earlier.
                Dim name As String = "T" & Clean(t, "RefN") & ".txt"
                For Each c As Char In Path.GetInvalidFileNameChars
                    name = name.Replace(c, "_"c)
                Next
                File.WriteAllText(Path.Combine(inbox, name), HandheldFile(t))
                ' The status is set only on the loaded row; SaveKept does not write the
                ' Transaction table, and the next load resets it.
                t.Status = "Sent"
            Next
        End Sub

        ''' <summary>
        ''' Moves the loaded transactions' files out of the handheld folder's Exports (into Received beside the program),
        ''' reads each transaction's counts and the statuses of LStat.txt, and keeps them.
        ''' </summary>
        Public Sub ReceiveFromHandheld()
            Dim hh As String = Folder()
            If hh = String.Empty Then Exit Sub
            Dim exports As String = Path.Combine(hh, "Exports")
            Dim received As String = Path.Combine(Globals.AppPath, "Received")
            Directory.CreateDirectory(received)
            ' Maps TxnID to the status the handheld reported, taken from LStat.txt and from each
            ' transaction file's HD. For the same TxnID, whichever file is read last wins.
            Dim statuses As New Dictionary(Of String, String)
            If Directory.Exists(exports) Then
                For Each f As String In Directory.GetFiles(exports, "*.txt")
                    Dim name As String = Path.GetFileName(f)
                    ' Only LStat.txt (in any case) and names starting with an uppercase T are
                    ' handled; any other file stays in Exports.
                    Dim isStatus As Boolean = name.Equals("LStat.txt", StringComparison.OrdinalIgnoreCase)
                    If Not isStatus AndAlso Not name.StartsWith("T") Then Continue For
                    ' A file of a transaction that is not loaded here (another program's) stays in Exports.
                    Dim id As String = (File.ReadAllText(f) & vbTab & vbTab).Split(ControlChars.Tab)(1)
                    ' The id is field 1 of the file's text. The two tabs appended guarantee that
                    ' field exists, so a file without a tab yields an empty id that matches no
                    ' loaded transaction.
                    If Not isStatus AndAlso QBD.Transaction.Select("TxnID = '" & id.Replace("'", "''") & "'").Length = 0 Then Continue For
                    Dim dest As String = Path.Combine(received, name)
                    ' File.Move does not overwrite, so an earlier copy in Received is removed
                    ' first.
                    If File.Exists(dest) Then File.Delete(dest)
                    File.Move(f, dest)
                    ' who is the last folder name in the handheld path with trailing separators
                    ' trimmed; for example, C:\HH\Unit7\ gives Unit7.
                    If isStatus Then ReadStatuses(dest, statuses) Else ReadCounts(dest, statuses, Path.GetFileName(hh.TrimEnd(Path.DirectorySeparatorChar, "\"c)))
                Next
            End If
            ' ReadCounts changes rows only after it has recorded a status, so an empty map means
            ' nothing was changed and there is nothing to save.
            If statuses.Count = 0 Then
                MsgBox("Nothing was received from the handheld.", MsgBoxStyle.Information, m_base.ProgramName)
                Exit Sub
            End If
            ' Statuses whose TxnID is not loaded are ignored.
            For Each t As QBData.TransactionRow In QBD.Transaction.Select()
                If statuses.ContainsKey(t.TxnID) Then t.Status = statuses(t.TxnID)
            Next
            SaveKept()
            ShowCounts()
        End Sub

        ''' <summary>LStat.txt: TXNID TAB STATUS TAB pairs up to ##STOP##.</summary>
        Private Shared Sub ReadStatuses(ByVal file As String, ByVal statuses As Dictionary(Of String, String))
            Dim f() As String = IO.File.ReadAllText(file).Split(ControlChars.Tab)
            ' Fields are read in pairs (0,1), (2,3) and so on. The bound of f.Length - 2 skips an
            ' unpaired last field; for example, 5 fields give two pairs. A field starting with
            ' ##STOP## ends the read.
            For i As Integer = 0 To f.Length - 2 Step 2
                If f(i).StartsWith("##STOP##") Then Exit For
                statuses(f(i)) = f(i + 1)
            Next
        End Sub

        ''' <summary>
        ''' A transaction file: its DT counts (in the DT's unit, times its conversion) replace the
        ''' transaction's Update rows, its LI numbers its LineDetailData rows; who, the handheld that
        ''' counted, is its folder's name.
        ''' </summary>
        Private Sub ReadCounts(ByVal file As String, ByVal statuses As Dictionary(Of String, String), ByVal who As String)
            ' The first record must be an HD with at least 8 fields. A file that is empty or has a
            ' short HD changes nothing and adds no status.
            Dim recs() As String = IO.File.ReadAllText(file).Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            If recs.Length = 0 Then Exit Sub
            Dim hd() As String = recs(0).Split(ControlChars.Tab)
            If hd.Length < 8 Then Exit Sub
            Dim txnID As String = hd(1)
            statuses(txnID) = hd(5)
            Dim filter As String = "TxnID = '" & txnID.Replace("'", "''") & "'"
            ' Matching on TxnID alone means every kept Update and LineDetailData row of the
            ' transaction is removed, whichever handheld counted it. The received file therefore
            ' replaces everything kept for that transaction.
            For Each r As DataRow In QBD.Update.Select(filter)
                r.Delete()
            Next
            For Each r As DataRow In QBD.LineDetailData.Select(filter)
                r.Delete()
            Next
            ' item and ucnv carry over from the latest DT to the LI records after it. An LI record
            ' before any DT gets an empty item and a conversion of 1.
            Dim item As String = String.Empty
            Dim ucnv As Double = 1
            For Each rec As String In recs
                Dim f() As String = rec.Split(ControlChars.Tab)
                ' The HD record and any tag other than DT or LI fall through without effect; tags
                ' are compared without regard to case.
                Select Case f(0).ToUpperInvariant
                    Case "DT"
                        item = f(1)
                        ucnv = 1
                        If f.Length > 11 AndAlso f(11) <> String.Empty Then ucnv = CDbl(f(11))
                        ' Counts are stored in base units: a count of 3 at conversion 12 stores
                        ' 36. A zero count adds no row, but it still sets the item and conversion
                        ' for the LI records that follow.
                        Dim cnt As Double = CDbl(f(6)) * ucnv
                        If cnt = 0 Then Continue For
                        Dim u As QBData.UpdateRow = CType(QBD.Update.NewRow, QBData.UpdateRow)
                        ' Post sets Selected afresh from the chosen transactions, so this starting
                        ' value lasts only until then.
                        u.Selected = True
                        u.TxnID = txnID
                        u._Item = item
                        u.RefN = hd(2)
                        u.Entity = hd(3)
                        u.Who = who
                        u.Qty = cnt
                        QBD.Update.Rows.Add(u)
                    Case "LI"
                        Dim d As QBData.LineDetailDataRow = CType(QBD.LineDetailData.NewRow, QBData.LineDetailDataRow)
                        d.TxnID = txnID
                        d.RefN = hd(2)
                        d.Entity = hd(3)
                        d("Who") = who
                        d("_Item") = item
                        d("Detail") = f(1)
                        ' An LI quantity is scaled by the same conversion as its DT, so detail
                        ' rows and counts are kept in the same unit.
                        d("Qty") = CDbl(f(2)) * ucnv
                        QBD.LineDetailData.Rows.Add(d)
                End Select
            Next
        End Sub

        ''' <summary>Shows the kept counts on the loaded lines, in each line's unit.</summary>
        Private Sub ShowCounts()
            ' Sums the kept quantities per transaction and item name, then divides by the line's
            ' conversion: 36 kept for a line with conversion 12 shows 3. With no kept rows it
            ' shows 0. Two lines of the same item in one transaction each show the whole sum.
            For Each l As QBData.TxnLineRow In QBD.TxnLine.Select("Status <> " & CInt(StatusType.Fix))
                If l.IsNull("Name") Then Continue For
                Dim sum As Object = QBD.Update.Compute("Sum(Qty)", "TxnID = '" & l.TxnID.Replace("'", "''") & "' AND [_Item] = '" & l.Name.Replace("'", "''") & "'")
                If IsDBNull(sum) Then l.ScanQty = 0 Else l.ScanQty = CDbl(sum) / l.Conversion
            Next
        End Sub

        ''' <summary>Refreshes the kept serial and lot records from QuickBooks, grouped by transaction.</summary>
        Public Sub RefreshDetails()
            ' Rows are sorted by TxnID so each transaction's rows reach the part together. With
            ' none kept, nothing is called or saved.
            Dim rows() As QBData.LineDetailDataRow = CType(QBD.LineDetailData.Select("", "TxnID"), QBData.LineDetailDataRow())
            If rows.Length = 0 Then Exit Sub
            m_base.UpdateDetails(QBD, rows)
            SaveKept()
        End Sub

        ''' <summary>Posts the counts of the selected transactions as the part's new transactions.</summary>
        Public Sub Post()
            ' When posting needs an account and none is stored under Update/TxnAccount, the user
            ' must pick one; cancelling that choice stops the post.
            If m_base.TxnNeedsAccount AndAlso m_base.GetProgKeyStr("TxnAccount", "", "Update") = String.Empty AndAlso Not ChooseAccount() Then Exit Sub
            Dim ids As New List(Of String)
            For Each t As QBData.TransactionRow In SelectedTxns()
                ids.Add(t.TxnID)
            Next
            ' The negative rows that a post leaves for over-counts record what was taken out; they hold no count to post.
            For Each u As QBData.UpdateRow In QBD.Update.Select()
                ' Every row is set: true only for rows of the chosen transactions with a positive
                ' quantity, and false for all others. The Selected flags that PostNewTxns receives
                ' therefore name exactly these rows.
                u.Selected = ids.Contains(u.TxnID) AndAlso u.Qty > 0
            Next
            m_base.PostNewTxns(QBD)
            ' Saved and shown again after the post, since the part's post works on QBD's Update
            ' rows.
            SaveKept()
            ShowCounts()
        End Sub

        ''' <summary>Lets the user pick the account of the new transactions (setting Update/TxnAccount).</summary>
        Public Function ChooseAccount() As Boolean
            ' Returns False when the dialog is cancelled or has no account to choose. Only the
            ' account's FullName is stored, not its number.
            Using d As New AccountDialog(m_base.GetAccountList(QBD))
                d.Text = m_base.ProgramName
                If d.ShowDialog(Me) <> DialogResult.OK OrElse d.Accounts.SelectedItem Is Nothing Then Return False
                m_base.SaveProgKeyStr("TxnAccount", CType(d.Accounts.SelectedItem, AccountBaseClass.Account).FullName, "Update")
            End Using
            Return True
        End Function
    End Class

    ''' <summary>A list of accounts to pick one from.</summary>
    Public Class AccountDialog
        Inherits Form

        ''' <summary>
        ''' Public so that ChooseAccount can read the chosen item once the dialog closes.
        ''' </summary>
        Public ReadOnly Accounts As New ComboBox

        Public Sub New(ByVal list As List(Of AccountBaseClass.Account))
            ClientSize = New Size(320, 70)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            Accounts.Dock = DockStyle.Top
            Accounts.DropDownStyle = ComboBoxStyle.DropDownList
            ' Items are shown through Account.ToString, which puts the account number, when
            ' present, before the name.
            Accounts.Items.AddRange(list.ToArray)
            ' The first account is preselected, so OK on a non-empty list always returns an
            ' account.
            If Accounts.Items.Count > 0 Then Accounts.SelectedIndex = 0
            Dim ok As New Button
            ok.Text = "OK"
            ok.DialogResult = DialogResult.OK
            ok.Dock = DockStyle.Bottom
            Controls.Add(ok)
            Controls.Add(Accounts)
            AcceptButton = ok
        End Sub
    End Class

End Namespace
