''' <summary>
''' Counts items on a handheld against the rows of Data.DETAILTOTAL. A row becomes current by a
''' barcode scan, by a grid tap or after a count, and Add or a scan adds the quantity typed on an
''' on-screen keypad. CurRow drives the labels, button states and grid selection, and the lock flag
''' stops the grid's current-cell handler and the CurRow setter from feeding each other. The bin
''' combo holds the current site's bins and sets CurrentBin. UpdateLineFilter then narrows the grid
''' lines by bin and fill state. Init must run first: it hooks the scanner, loads the saved view
''' settings and starts the FrmScan journal, and CleanUp undoes the hook and saves those settings.
''' </summary>
Public Class FrmScanKeys

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add this line after InitializeComponent()
        BS.DataSource = Data.DETAILTOTAL
        DGDetail.DataSource = BS.List
        ' Mono's grid throws on a change of its list until it has a window handle. The throw keeps
        ' the change from the scan screen's grid, which listens after this one, so the handle is
        ' made now.
        Dim handle As IntPtr = DGDetail.Handle


    End Sub
    ''' <summary>
    ''' Key 1 pops MuView and key 2 runs the sort. Key 3 opens the detail screen only when MuDetail
    ''' is both in Mu's items and enabled; otherwise it, like any other key, moves focus to the next
    ''' zone.
    ''' </summary>
    Private Sub FrmScanKeys_HotKeyPressed(ByVal key As Integer) Handles Me.HotKeyPressed
        Select Case key
            Case 1
                MuView.Pop()
            Case 2
                MuSort_Click(Me, EventArgs.Empty)
            Case 3
                If Mu.MenuItems.Contains(MuDetail) Then
                    If MuDetail.Enabled Then MuDetail_Click(Me, EventArgs.Empty)
                Else
                    FrmScanKeys_TabPress()
                End If
            Case Else
                FrmScanKeys_TabPress()
        End Select
    End Sub

   ''' <summary>
   ''' True when the current count's QTYPAT contains a star, so QtyScan reads matching scans as
   ''' quantities; set only in Init.
   ''' </summary>
   Private m_isqtypat As Boolean
#Region "bin"

    ''' <summary>
    ''' Starts True, so the first UpdateBinFilter that finds no bins still hides PanBin; the setter
    ''' touches the panel only on a real change.
    ''' </summary>
    Private m_binvisible As Boolean = True
    Private Property BinVisible() As Boolean
        Get
            Return m_binvisible
        End Get
        Set(ByVal value As Boolean)
            If m_binvisible <> value Then
                m_binvisible = value
                PanBin.Visible = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Binds the bin combo to the current site's bins, ordered by ORD, and keeps the earlier bin
    ''' selected while it is still listed; otherwise the first bin is selected.
    ''' </summary>
    Public Sub UpdateBinFilter()
        ' Saved before the filters change, because each change can move the combo selection and,
        ' through UpdateBin, overwrite CurrentBin.
        Dim location As String = CurrentBin
        BSBin.DataSource = Data.BINS
        ' The combo is bound while the filter is SITE = '' and only then narrowed to CurrentSite.
        BSBin.Filter = "SITE = ''"
        BSBin.Sort = "ORD"
        CmbBin.DataSource = BSBin
        CmbBin.DisplayMember = "NAME"
        CmbBin.ValueMember = "BIN"
        Dim filter As String = String.Format("SITE = '{0}'", CurrentSite)


        ' When CurrentSite is empty the two filters match and the filter is not reassigned.
        If BSBin.Filter <> filter Then
            BSBin.Filter = filter
        End If
        ' Stays 0 when the saved bin is not among this site's bins, so the first bin by ORD is
        ' chosen.
        Dim index As Object = 0
        If BSBin.Count > 0 Then
            BinVisible = True
            Dim i As Integer
            ' The loop has no early exit, so if two rows share a bin code the later one wins.
            For i = 0 To CmbBin.Items.Count - 1
                With DirectCast(CType(CmbBin.Items(i), DataRowView).Row, ScanData.BINSRow)
                    If .BIN = location Then
                        index = i
                    End If
                End With
            Next
            ' Setting the index can raise SelectedIndexChanged, which already runs UpdateBin. A
            ' failure here is ignored, and UpdateBin is still called directly so CurrentBin and
            ' the line filter match the combo.
            Try
                CmbBin.SelectedIndex = index
            Catch ex As Exception
            End Try
            UpdateBin()
        Else
            ' No bins for this site: the panel hides, and CurrentBin keeps whatever value it had,
            ' since UpdateBin is not called.
            BinVisible = False
        End If
    End Sub
    ''' <summary>
    ''' While the bin panel is shown, copies the combo's value into CurrentBin and refilters the
    ''' lines. While it is hidden, counts go to an empty bin and the filter is left alone.
    ''' </summary>
    Private Sub UpdateBin()
        If m_binvisible Then
            Try
                CurrentBin = CmbBin.SelectedValue
            Catch ex As Exception
                CurrentBin = String.Empty
            End Try

            UpdateLineFilter()

        Else
            CurrentBin = String.Empty

        End If
    End Sub
    ''' <summary>
    ''' Builds the line filter from three switches. Example: panel shown, BinFilter on, Showfilled
    ''' off and CurrentBin A1 give (BIN = 'A1' OR BIN = '') AND CNT &lt;&gt; QTY, so only unfinished
    ''' lines for A1 or for no bin appear.
    ''' </summary>
    Private Sub UpdateLineFilter()

        Dim filter As String
        If m_binvisible AndAlso BinFilter Then
            If Showfilled Then
                filter = String.Format("BIN = '{0}' OR BIN = ''", CurrentBin)
            Else
                filter = String.Format("(BIN = '{0}' OR BIN = '') AND CNT <> QTY", CurrentBin)
            End If
        Else
            If Showfilled Then
                filter = String.Empty
            Else
                filter = "CNT <> QTY"
            End If

        End If

        ' Returns early only when the filter is unchanged and the current row still belongs to a
        ' table. A detached row forces the reselection below even when the filter is the same.
        If BS.Filter = filter AndAlso CurRow IsNot Nothing AndAlso CurRow.RowState <> DataRowState.Detached Then Return


        ' A new filter can drop the current row from view, so the first visible line becomes
        ' current, or none if the list is empty.
        BS.Filter = filter
        If BS.Count > 0 Then
            CurRow = BS.Item(0).Row
        Else
            CurRow = Nothing
        End If

        Panel2.Refresh()
    End Sub

#End Region

    ''' <summary>
    ''' Order matters here. Bins come before the Showfilled and BinFilter setters, because each of
    ''' those calls UpdateLineFilter, which reads CurrentBin. Disp is set before CurRow, so the
    ''' setter picks the labels for the saved view.
    ''' </summary>
    Public Overrides Sub Init(ByVal param As Object)
        MyBase.Init(param)

        If Scanner.IsScanner Then
            ' The same delegate is removed in CleanUp.
            AddHandler Scanner.Scan, AddressOf Scanner_Scan
            Scanner.Enabled(Me) = True
        End If

        UpdateBinFilter()

        BS.DataSource = Data.DETAILTOTAL
        ' MuDetail is taken out of Mu when LIMode is disabled; CleanUp adds it back.
        MuDetailVisible = Not ScanData.LIMode.IsDisabled
        ' Defaults to DSC. A saved byte that is neither DSC nor LOC lands in the setter's Case
        ' Else and becomes NAME.
        Disp = CType(CType(GetSetting("DispType", DispType.DSC), Byte), DispType)
        Showfilled = CType(GetSetting("ShowFilled", True), Boolean)
        BinFilter = CType(GetSetting("BinFilter", True), Boolean)

        ' The pattern splits at its star into a prefix and a suffix, and a literal star inside
        ' either part is written as <star> and restored after the split. Example: Q*X gives the
        ' prefix Q and the suffix X, so m_patstart is 1 and m_patlen is 2.
        If ScanData.CurRow.QTYPAT.IndexOf("*") <> -1 Then
            m_isqtypat = True
            m_pat = ScanData.CurRow.QTYPAT.Split(New [Char]() {"*"c})
            m_pat(0) = m_pat(0).Replace("<star>", "*")
            m_pat(1) = m_pat(1).Replace("<star>", "*")
            m_patstart = m_pat(0).Length
            m_patlen = m_pat(1).Length + m_patstart
        Else
            m_isqtypat = False
        End If


        ' True when the grid shows fewer rows than BS holds, which narrows the item column by the
        ' scroll bar width.
        Scroll = (DGDetail.VisibleRowCount < BS.Count)

        If BS.Count > 0 Then
            CurRow = BS.Item(0).Row
        Else
            CurRow = Nothing
        End If
        FrmScan.StateInit()
    End Sub
    ''' <summary>
    ''' Visibility is membership in Mu's items; hot key 3 tests the same membership.
    ''' </summary>
    Private Property MuDetailVisible() As Boolean
        Get
            Return Mu.MenuItems.Contains(MuDetail)
        End Get
        Set(ByVal value As Boolean)
            If Mu.MenuItems.Contains(MuDetail) <> value Then
                If value Then
                    Mu.MenuItems.Add(MuDetail)
                Else
                    Mu.MenuItems.Remove(MuDetail)
                End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' Focus zones that the Tab key cycles through: the grid, the Add, Clear, Cancel and Done
    ''' buttons, and the digit keypad with Back.
    ''' </summary>
    Public Enum ZonesType
        Grid
        Qty
        Keys
    End Enum
    ''' <summary>
    ''' Set by the GotFocus handlers and starts as Grid, the enum's zero value.
    ''' </summary>
    Dim zone As ZonesType
    Private m_scroll As Boolean
    ''' <summary>
    ''' Mirrors Init. It stops the scanner, puts MuDetail back into Mu, saves the three view
    ''' settings, then clears the sort and detaches BS from the table.
    ''' </summary>
    Protected Overrides Sub CleanUp()
        MyBase.CleanUp()

        If Scanner.IsScanner Then
            Scanner.Enabled(Me) = False
            RemoveHandler Scanner.Scan, AddressOf Scanner_Scan
        End If

        MuDetailVisible = True
        SaveSetting("DispType", CByte(Disp))
        SaveSetting("ShowFilled", Me.Showfilled)
        SaveSetting("BinFilter", Me.BinFilter)

        BS.Sort = String.Empty
        BS.DataSource = Nothing
    End Sub
    Private m_pat() As String
    Private m_patstart As Integer
    Private m_patlen As Integer
    ''' <summary>
    ''' True only when the scan has the prefix and the suffix and the text between them parses as an
    ''' Integer. Example: with Q*X, the scan Q12X has length 4, so Substring(1, 4 - 2) gives 12. A
    ''' scan whose ends match but whose middle is not a number returns False and is treated as an
    ''' item.
    ''' </summary>
    Private Function QtyScan(ByVal scan As String) As Boolean

        If m_isqtypat AndAlso scan.StartsWith(m_pat(0)) AndAlso scan.EndsWith(m_pat(1)) Then
            Try
                NumTxtQty.Value = CDec(Integer.Parse(scan.Substring(m_patstart, scan.Length - m_patlen)))
                Scan1.Text = scan
                Scan2.Text = "Qty: " & NumTxtQty.Value
                Return True
            Catch ex As Exception

            End Try
        End If
        Return False
    End Function
    Private m_scanv As String
    ''' <summary>
    ''' A quantity scan only fills NumTxtQty. Any other scan is looked up with FindByScan and
    ''' counted by the typed quantity, or by 1.
    ''' </summary>
    Private Sub Scanner_Scan(ByVal source As Object, ByVal e As ScannerBase.IScanner.ScanEventArgs)
        If QtyScan(e.Scan) Then Return

        m_scanv = e.Scan
        Scan1.Text = e.Scan
        Dim scanrow As ScanData.DETAILTOTALRow = Data.DETAILTOTAL.FindByScan(e.Scan)
        ' A failure in the CurRow setter is ignored, so AddScan still runs and reports Item Not
        ' Found when the row is Nothing.
        Try
            CurRow = scanrow
        Catch ex As Exception
        End Try
        AddScan(scanrow, GetUDQty)
    End Sub
    ''' <summary>
    ''' Zero or a negative value in the quantity box counts as one unit.
    ''' </summary>
    Private Function GetUDQty() As Decimal
        If NumTxtQty.Value > 0 Then
            Return NumTxtQty.Value
        Else
            Return 1
        End If
    End Function


    ''' <summary>
    ''' Auto-prompt rows go to the detail screen instead of being counted. Otherwise the quantity
    ''' goes to three places: the row's CNT, a DETAIL entry for the current site and bin, and the
    ''' FrmScan journal. Going over QTY only warns. The box then resets to 0, so the next scan
    ''' counts 1.
    ''' </summary>
    Private Sub AddScan(ByVal scanRow As ScanData.DETAILTOTALRow, ByVal qty As Integer)

        If scanRow IsNot Nothing Then
            If scanRow.isAutoPrompt Then
                Me.Close(FormsType.Detail, New FrmDetail.DetailPrams(FormsType.ScanKey, scanRow))
            Else
                scanRow.CNT += qty

                Data.DETAIL.AddScan(scanRow, qty, CurrentSite, CurrentBin)
                FrmScan.StateAdd(scanRow, qty)
                If scanRow.CNT > scanRow.QTY Then
                    MsgBox("Qty is Over", MsgBoxStyle.Information, "Scan")
                End If
                NumTxtQty.Value = 0
                ' Keeps the row current unless it has just become complete while filled lines are
                ' hidden.
                CurRow = GetNewCurrentRow()
            End If
        Else
            ' Reached only from a scan, because BtAdd is disabled whenever CurRow is Nothing.
            Scan1.Text = m_scanv
            MsgBox("Item Not Found: " & m_scanv, MsgBoxStyle.OkOnly, Nothing)
            Scan2.Text = "Item Not Found"
        End If
    End Sub
    Private Sub MuDetail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MuDetail.Click
        Me.Close(FormsType.Detail, New FrmDetail.DetailPrams(FormsType.ScanKey, CurRow))
    End Sub

    Private Sub MuSort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuSort.Click
        ' Sorts by the column shown in the grid, with ORD breaking ties.
        BS.Sort = DispString & ", ORD"
    End Sub

    Private Sub BtX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles Bt7.Click, Bt8.Click, Bt9.Click, Bt4.Click, Bt5.Click, Bt6.Click, _
    Bt3.Click, Bt2.Click, Bt1.Click, Bt0.Click
        ' Each digit button's caption is its digit.
        NumTxtQty.AddNumber(CType((CType(sender, SelectButton).Text), Integer))
    End Sub

    Private Sub BtBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtBack.Click
        NumTxtQty.Bksp()
    End Sub

    Private Sub BtAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtAdd.Click
        AddScan(CurRow, GetUDQty)
    End Sub

    Private Sub BtClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtClear.Click
        If CurRow IsNot Nothing Then
            CurRow.ClearCount(CurrentSite, CurrentBin)
            ' Journal record on a new line: CL, the item name, the site and the bin, separated by
            ' tabs.
            FrmScan.WriteState(vbNewLine & "CL" & vbTab & CurRow.NAME & vbTab & CurrentSite & vbTab & CurrentBin)
            ' Runs the setter again with the same row, so the labels, the detail text and the
            ' Detail enable state show the cleared count.
            CurRow = CurRow
        End If

    End Sub

    Private Sub BtCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtCancel.Click
        If MsgBox("Any Changes May Be Lost." & ControlChars.CrLf & ControlChars.CrLf & _
        "Are You Sure?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            ' Cancel ends the journal without SaveFile, so the counts are not written to the file.
            StateEnd()
            Me.Close(FormsType.Back, Nothing)
        End If
    End Sub

    Private Sub BtDone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtDone.Click
        ' The file is saved before the journal is removed.
        ScanData.CurRow.SaveFile()
        StateEnd()
        Me.Close(FormsType.Back, Nothing)
    End Sub

    ''' <summary>
    ''' The count is saved or dropped: the journal that FrmScan.StateInit began or replayed ends.
    ''' </summary>
    Private Sub StateEnd()
        ' Clears the journal state, closes its reader and deletes state.sav beside the executable.
        ' File.Delete raises no error when that file is already gone.
        Base.StateInProgress = False
        If Base.StateReader IsNot Nothing Then
            Base.StateReader.Close()
            Base.StateReader = Nothing
        End If
        System.IO.File.Delete(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\state.sav")
    End Sub


    Private Sub MuDesc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuDesc.Click
        Disp = DispType.DSC
    End Sub

    Private Sub MuLoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuLoc.Click
        Disp = DispType.LOC
    End Sub

    Private Sub MuProd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuProd.Click
        Disp = DispType.NAME
    End Sub
    Private m_disp As DispType
    ''' <summary>
    ''' Byte-based so SaveSetting and GetSetting can store it. In order the members are 0 NAME, 1
    ''' DSC and 2 LOC.
    ''' </summary>
    Private Enum DispType As Byte
        NAME
        DSC
        LOC
    End Enum
    ''' <summary>
    ''' The active choice's menu item is disabled and checked so it can't be picked again. The
    ''' grid's item column is then remapped by name and by property descriptor to the matching
    ''' field.
    ''' </summary>
    Private Property Disp() As DispType
        Get
            Return m_disp
        End Get
        Set(ByVal value As DispType)
            m_disp = value
            Select Case value
                Case DispType.DSC
                    Label1.Text = "Description"
                    MuDesc.Enabled = False
                    MuDesc.Checked = True
                    MuLoc.Enabled = True
                    MuLoc.Checked = False
                    MuProd.Enabled = True
                    MuProd.Checked = False
                Case DispType.LOC
                    Label1.Text = "Location"
                    MuDesc.Enabled = True
                    MuDesc.Checked = False
                    MuLoc.Enabled = False
                    MuLoc.Checked = True
                    MuProd.Enabled = True
                    MuProd.Checked = False
                Case Else
                    m_disp = DispType.NAME
                    Label1.Text = "Product Code"
                    MuDesc.Enabled = True
                    MuDesc.Checked = False
                    MuLoc.Enabled = True
                    MuLoc.Checked = False
                    MuProd.Enabled = False
                    MuProd.Checked = True

            End Select
            DGCItem.MappingName = DispString
            DGCItem.PropertyDescriptor = BS.GetItemProperties(Nothing)(DispString)
        End Set
    End Property
    ''' <summary>
    ''' Column name for the current view; it is used as the grid column mapping and as the main sort
    ''' key.
    ''' </summary>
    Private ReadOnly Property DispString() As String
        Get
            Select Case m_disp
                Case DispType.DSC
                    Return "DSC"
                Case DispType.LOC
                    Return "LOC"
                Case Else
                    Return "NAME"
            End Select
        End Get

    End Property
    Private Sub MuShowFilled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuShowFilled.Click
        Showfilled = Not Showfilled
    End Sub
    ''' <summary>
    ''' The menu check mark is the only storage. Every set refilters the lines, even when the value
    ''' is unchanged.
    ''' </summary>
    Private Property Showfilled() As Boolean
        Get
            Return MuShowFilled.Checked
        End Get
        Set(ByVal value As Boolean)
            MuShowFilled.Checked = value
            UpdateLineFilter()
        End Set
    End Property

    Private Sub MuBinFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuBinFilter.Click
        BinFilter = Not BinFilter

    End Sub
    ''' <summary>
    ''' With the filter off, lines from every bin show, and the combo moves to the current row's
    ''' bin. Through SelectedIndexChanged and UpdateBin, that also changes CurrentBin and refilters.
    ''' </summary>
    Private Property BinFilter() As Boolean
        Get
            Return MuBinFilter.Checked
        End Get
        Set(ByVal value As Boolean)
            MuBinFilter.Checked = value
            UpdateLineFilter()
            If BinVisible AndAlso (Not MuBinFilter.Checked) AndAlso CurRow IsNot Nothing AndAlso _
            Not String.IsNullOrEmpty(CurRow.BIN) Then
                Dim i As Integer
                Try

                    For i = 0 To CmbBin.Items.Count - 1
                        If CType(CmbBin.Items(i), DataRowView).Item("BIN") = CurRow.BIN Then
                            CmbBin.SelectedIndex = i
                        End If
                    Next

                Catch ex As Exception
                End Try

            End If
        End Set
    End Property
    Private m_currow As ScanData.DETAILTOTALRow = Nothing

    ''' <summary>
    ''' Setting Nothing clears the labels and disables Add, Clear and Detail. Setting a row shows
    ''' the two of NAME, DSC and LOC that the grid column does not show, then selects the row in the
    ''' grid and unselects every other one.
    ''' </summary>
    Private Property CurRow() As ScanData.DETAILTOTALRow
        Get
            Return m_currow

        End Get
        Set(ByVal value As ScanData.DETAILTOTALRow)
            If value Is Nothing Then
                m_currow = Nothing
                Scan2.Text = String.Empty
                BtAdd.Enabled = False
                BtClear.Enabled = False
                MuDetail.Enabled = False
                Dim i As Integer
                For i = 0 To BS.Count - 1
                    DGDetail.UnSelect(i)
                Next
                MuDetail.Text = "Detail"
            Else
                m_currow = value
                ' Lines are matched by NAME, so the first visible line with that name is the one
                ' selected.
                Dim index As Integer = BS.Find("NAME", value.NAME)

                Select Case m_disp
                    Case DispType.DSC
                        Scan1.Text = value.NAME
                        Scan2.Text = value.LOC
                    Case DispType.LOC
                        Scan1.Text = value.NAME
                        Scan2.Text = value.DSC
                    Case Else
                        Scan1.Text = value.DSC
                        Scan2.Text = value.LOC
                End Select
                BtAdd.Enabled = True
                BtClear.Enabled = True
                ' Detail is offered once something has been counted, or always in auto-prompt
                ' mode.
                MuDetail.Enabled = value.CNT > 0 OrElse ScanData.LIMode.IsAutoPrompt
                MuDetail.Text = value.DetailText

                DGDetail.Select(index)
                ' Moving the grid's current row raises CurrentCellChanged; lock makes that handler
                ' return at once instead of setting CurRow again.
                lock = True
                If DGDetail.CurrentRowIndex <> index Then
                    DGDetail.CurrentRowIndex = index
                End If
                lock = False
                Dim i As Integer
                For i = 0 To BS.Count - 1
                    If i <> index Then
                        DGDetail.UnSelect(i)
                    End If
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads CurRow.CNT directly, so CurRow must not be Nothing. Example: with QTY 5, CNT reaching
    ''' 5 while Showfilled is off falls out of the CNT &lt;&gt; QTY filter, so BS item 0 becomes
    ''' current.
    ''' </summary>
    Private Function GetNewCurrentRow() As ScanData.DETAILTOTALRow
        If Showfilled OrElse CurRow.CNT <> CurRow.QTY Then
            Return CurRow
        Else
            If BS.Count < 1 Then
                Return Nothing
            Else
                Try
                    Return BS.Item(0).Row
                Catch ex As Exception
                    Return Nothing
                End Try
            End If
        End If
    End Function

    ''' <summary>
    ''' Also handles Click, so tapping the current row selects it again. With the bin filter off,
    ''' the combo follows the chosen row's bin. Lock stays set through that change so any grid event
    ''' it causes is ignored, and errors are dropped.
    ''' </summary>
    Private Sub DGDetail_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles DGDetail.CurrentCellChanged, DGDetail.Click
        If lock Then Return
        lock = True
        Try
            CurRow = BS.Item(DGDetail.CurrentRowIndex).Row

            If BinVisible AndAlso (Not BinFilter) AndAlso Not String.IsNullOrEmpty(CurRow.BIN) Then
                Dim i As Integer
                For i = 0 To CmbBin.Items.Count - 1
                    If CType(CmbBin.Items(i), DataRowView).Item("BIN") = CurRow.BIN Then
                        CmbBin.SelectedIndex = i
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
        lock = False
    End Sub

    ''' <summary>
    ''' Moves focus by the zone last recorded: from the grid to the quantity box, from the keypad to
    ''' the grid, and from the action buttons to the middle key Bt5.
    ''' </summary>
    Private Sub FrmScanKeys_TabPress() Handles Me.TabPress
        Select Case zone
            Case ZonesType.Grid
                NumTxtQty.Focus()
            Case ZonesType.Keys
                DGDetail.Focus()
            Case Else
                Bt5.Focus()
        End Select


    End Sub

    Private Sub ZoneKeys_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
    Bt1.GotFocus, Bt2.GotFocus, Bt3.GotFocus, Bt4.GotFocus, Bt5.GotFocus, Bt6.GotFocus, Bt7.GotFocus, _
    Bt9.GotFocus, Bt8.GotFocus, _
    Bt0.GotFocus, BtBack.GotFocus
        zone = ZonesType.Keys
    End Sub

    Private Sub ZoneQty_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtClear.GotFocus, _
    BtAdd.GotFocus, BtCancel.GotFocus, BtDone.GotFocus
        zone = ZonesType.Qty
    End Sub

    Private Sub ZoneGrid_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGDetail.GotFocus
        zone = ZonesType.Grid
    End Sub

    ''' <summary>
    ''' The item column takes whatever width is left after the count, unit and quantity columns, the
    ''' border, the scroll bar when shown and a 5-pixel margin.
    ''' </summary>
    Private Sub DGDetail_Resize(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles DGDetail.Resize
        Try
            DGCItem.Width = DGDetail.Width - SystemInformation.BorderSize.Width - GridScrollWidth - _
                DGCCnt.Width - DGCUnt.Width - DGCQty.Width - 5
        Catch ex As Exception

        End Try
    End Sub

    Private Sub UDQty_MoveDown(ByVal sender As Object)
        If BtAdd.Enabled Then
            BtAdd.Focus()
        Else
            BtCancel.Focus()

        End If
    End Sub

    Private Sub UDQty_MoveUp(ByVal sender As Object)
        BtDone.Focus()

    End Sub

    ''' <summary>
    ''' The action buttons form a ring: Add, Clear, Cancel, Done and the quantity box. A disabled
    ''' Add or Clear is skipped and focus goes to Cancel or the quantity box.
    ''' </summary>
    Private Sub BtAdd_MoveDown(ByVal sender As Object) Handles BtAdd.MoveDown, BtAdd.MoveRight
        If BtClear.Enabled Then
            BtClear.Focus()
        Else
            BtCancel.Focus()
        End If
    End Sub
    Private Sub BtAdd_MoveUp(ByVal sender As Object) Handles BtAdd.MoveLeft, BtAdd.MoveUp
        NumTxtQty.Focus()
    End Sub

    Private Sub BtClear_MoveDown(ByVal sender As Object) Handles BtClear.MoveDown, BtClear.MoveRight
        BtCancel.Focus()

    End Sub
    Private Sub BtClear_MoveUp(ByVal sender As Object) Handles BtClear.MoveUp, BtClear.MoveLeft
        If BtAdd.Enabled Then
            BtAdd.Focus()
        Else
            NumTxtQty.Focus()
        End If

    End Sub
    Private Sub BtCancel_MoveDown(ByVal sender As Object) Handles BtCancel.MoveDown, BtCancel.MoveRight
       BtDone.Focus()

    End Sub

    Private Sub BtCancel_MoveUp(ByVal sender As Object) Handles BtCancel.MoveUp, BtCancel.MoveLeft
        If BtClear.Enabled Then
            BtClear.Focus()
        Else
            NumTxtQty.Focus()
        End If
    End Sub
    Private Sub BtDone_MoveDown(ByVal sender As Object) Handles BtDone.MoveDown, BtDone.MoveRight
        NumTxtQty.Focus()
    End Sub
    Private Sub BtDone_MoveUp(ByVal sender As Object) Handles BtDone.MoveUp, BtDone.MoveLeft
        BtCancel.Focus()

    End Sub
#Region "Zones"
#Region "Bt0"

    ''' <summary>
    ''' Keypad arrows wrap. Left and right walk one ring: 7 8 9 4 5 6 1 2 3 0 Back. Up and down wrap
    ''' within columns, with 0 below 1 and 2 and Back below 3, so down from 0 reaches 7 and down
    ''' from Back reaches 9.
    ''' </summary>
    Private Sub Bt0_MoveDown(ByVal sender As Object) Handles Bt0.MoveDown
        Bt7.Focus()
    End Sub

    Private Sub Bt0_MoveLeft(ByVal sender As Object) Handles Bt0.MoveLeft
        Bt3.Focus()
    End Sub

    Private Sub Bt0_MoveRight(ByVal sender As Object) Handles Bt0.MoveRight
        BtBack.Focus()
    End Sub

    Private Sub Bt0_MoveUp(ByVal sender As Object) Handles Bt0.MoveUp
        Bt1.Focus()
    End Sub

#End Region

#Region "Bt1"

    Private Sub Bt1_MoveDown(ByVal sender As Object) Handles Bt1.MoveDown
        Bt0.Focus()
    End Sub

    Private Sub Bt1_MoveLeft(ByVal sender As Object) Handles Bt1.MoveLeft
        Bt6.Focus()
    End Sub

    Private Sub Bt1_MoveRight(ByVal sender As Object) Handles Bt1.MoveRight
        Bt2.Focus()
    End Sub

    Private Sub Bt1_MoveUp(ByVal sender As Object) Handles Bt1.MoveUp
        Bt4.Focus()
    End Sub

#End Region

#Region "Bt2"

    Private Sub Bt2_MoveDown(ByVal sender As Object) Handles Bt2.MoveDown
        Bt0.Focus()
    End Sub

    Private Sub Bt2_MoveLeft(ByVal sender As Object) Handles Bt2.MoveLeft
        Bt1.Focus()
    End Sub

    Private Sub Bt2_MoveRight(ByVal sender As Object) Handles Bt2.MoveRight
        Bt3.Focus()
    End Sub

    Private Sub Bt2_MoveUp(ByVal sender As Object) Handles Bt2.MoveUp
        Bt5.Focus()
    End Sub

#End Region

#Region "Bt3"

    Private Sub Bt3_MoveDown(ByVal sender As Object) Handles Bt3.MoveDown
        BtBack.Focus()
    End Sub

    Private Sub Bt3_MoveLeft(ByVal sender As Object) Handles Bt3.MoveLeft
        Bt2.Focus()
    End Sub

    Private Sub Bt3_MoveRight(ByVal sender As Object) Handles Bt3.MoveRight
        Bt0.Focus()
    End Sub

    Private Sub Bt3_MoveUp(ByVal sender As Object) Handles Bt3.MoveUp
        Bt6.Focus()
    End Sub

#End Region

#Region "Bt4"

    Private Sub Bt4_MoveDown(ByVal sender As Object) Handles Bt4.MoveDown
        Bt1.Focus()
    End Sub

    Private Sub Bt4_MoveLeft(ByVal sender As Object) Handles Bt4.MoveLeft
        Bt9.Focus()
    End Sub

    Private Sub Bt4_MoveRight(ByVal sender As Object) Handles Bt4.MoveRight
        Bt5.Focus()
    End Sub

    Private Sub Bt4_MoveUp(ByVal sender As Object) Handles Bt4.MoveUp
        Bt7.Focus()
    End Sub

#End Region

#Region "Bt5"

    Private Sub Bt5_MoveDown(ByVal sender As Object) Handles Bt5.MoveDown
        Bt2.Focus()
    End Sub

    Private Sub Bt5_MoveLeft(ByVal sender As Object) Handles Bt5.MoveLeft
        Bt4.Focus()
    End Sub

    Private Sub Bt5_MoveRight(ByVal sender As Object) Handles Bt5.MoveRight
        Bt6.Focus()
    End Sub

    Private Sub Bt5_MoveUp(ByVal sender As Object) Handles Bt5.MoveUp
        Bt8.Focus()
    End Sub

#End Region

#Region "Bt6"

    Private Sub Bt6_MoveDown(ByVal sender As Object) Handles Bt6.MoveDown
        Bt3.Focus()
    End Sub

    Private Sub Bt6_MoveLeft(ByVal sender As Object) Handles Bt6.MoveLeft
        Bt5.Focus()
    End Sub

    Private Sub Bt6_MoveRight(ByVal sender As Object) Handles Bt6.MoveRight
        Bt1.Focus()
    End Sub

    Private Sub Bt6_MoveUp(ByVal sender As Object) Handles Bt6.MoveUp
        Bt9.Focus()
    End Sub

#End Region

#Region "Bt7"

    Private Sub Bt7_MoveDown(ByVal sender As Object) Handles Bt7.MoveDown
        Bt4.Focus()
    End Sub

    Private Sub Bt7_MoveLeft(ByVal sender As Object) Handles Bt7.MoveLeft
        BtBack.Focus()
    End Sub

    Private Sub Bt7_MoveRight(ByVal sender As Object) Handles Bt7.MoveRight
        Bt8.Focus()
    End Sub

    Private Sub Bt7_MoveUp(ByVal sender As Object) Handles Bt7.MoveUp
        Bt0.Focus()
    End Sub

#End Region

#Region "Bt8"

    Private Sub Bt8_MoveDown(ByVal sender As Object) Handles Bt8.MoveDown
        Bt5.Focus()
    End Sub

    Private Sub Bt8_MoveLeft(ByVal sender As Object) Handles Bt8.MoveLeft
        Bt7.Focus()
    End Sub

    Private Sub Bt8_MoveRight(ByVal sender As Object) Handles Bt8.MoveRight
        Bt9.Focus()
    End Sub

    Private Sub Bt8_MoveUp(ByVal sender As Object) Handles Bt8.MoveUp
        Bt0.Focus()
    End Sub

#End Region

#Region "Bt9"

    Private Sub Bt9_MoveDown(ByVal sender As Object) Handles Bt9.MoveDown
        Bt6.Focus()
    End Sub

    Private Sub Bt9_MoveLeft(ByVal sender As Object) Handles Bt9.MoveLeft
        Bt8.Focus()
    End Sub

    Private Sub Bt9_MoveRight(ByVal sender As Object) Handles Bt9.MoveRight
        Bt4.Focus()
    End Sub

    Private Sub Bt9_MoveUp(ByVal sender As Object) Handles Bt9.MoveUp
        BtBack.Focus()
    End Sub

#End Region

#End Region
#Region "BtBack"

    Private Sub BtBack_MoveDown(ByVal sender As Object) Handles BtBack.MoveDown
        Bt9.Focus()
    End Sub

    Private Sub BtBack_MoveLeft(ByVal sender As Object) Handles BtBack.MoveLeft
        Bt0.Focus()
    End Sub

    Private Sub BtBack_MoveRight(ByVal sender As Object) Handles BtBack.MoveRight
        Bt7.Focus()
    End Sub

    Private Sub BtBack_MoveUp(ByVal sender As Object) Handles BtBack.MoveUp
        Bt3.Focus()
    End Sub

#End Region
    ''' <summary>
    ''' Only the width that the scroll bar takes while Scroll is True.
    ''' </summary>
    Private ReadOnly Property GridScrollWidth() As Integer
        Get
            If m_scroll Then
                Return ScrollWidth
            Else
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' Re-entry guard shared by the CurRow setter and the grid's current-cell handler.
    ''' </summary>
    Private lock As Boolean = False

    ''' <summary>
    ''' Resizes the item column only when the value changes.
    ''' </summary>
    Private Property Scroll() As Boolean
        Get
            Return m_scroll
        End Get
        Set(ByVal value As Boolean)
            If m_scroll <> value Then
                m_scroll = value
                DGDetail_Resize(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only adds, deletes and resets can change the row count; item edits such as a new CNT are
    ''' ignored.
    ''' </summary>
    Private Sub BS_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) _
    Handles BS.ListChanged
        Select Case e.ListChangedType
            Case ComponentModel.ListChangedType.ItemAdded, ComponentModel.ListChangedType.ItemDeleted, _
            ComponentModel.ListChangedType.Reset
                Scroll = (DGDetail.VisibleRowCount < BS.Count)
        End Select

    End Sub

    ''' <summary>
    ''' Runs both on a user choice and on the code's own SelectedIndex sets in UpdateBinFilter,
    ''' BinFilter and the grid handler, and each time CurrentBin follows the combo.
    ''' </summary>
    Private Sub CmbBin_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbBin.SelectedIndexChanged
        UpdateBin()
    End Sub
End Class
