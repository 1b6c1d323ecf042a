''' <summary>
''' Runs a stock-count screen. A scanned barcode or the Add button raises a row's count in
''' DETAILTOTAL, adds a detail entry for the current site and bin, and appends a tab-separated
''' record to state.sav beside the executable. Init wires the scanner, builds the bin list, restores
''' the saved view settings and parses the quantity barcode pattern. It then calls StateInit, which
''' replays any open state reader so an interrupted session resumes. UpdateLineFilter picks the grid
''' rows, and the CurRow property keeps the labels, buttons, grid selection and bin combo in step.
''' Done and Cancel both delete state.sav before going back.
''' </summary>
Public Class FrmScan

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BS.DataSource = Base.Data.DETAILTOTAL
        DGDetail.DataSource = BS.List
    End Sub

#Region " Resource Strings "

    ''' <summary>
    ''' Names the focus group that last received focus, so that Tab can move to the next group.
    ''' </summary>
    Public Enum ZonesType
        Grid
        Qty
        Bt
    End Enum

#End Region

#Region " Variable Declaration "

    ''' <summary>
    ''' Set by Init when the transaction's QTYPAT contains an asterisk, which marks a quantity
    ''' barcode with a fixed prefix and suffix around the number.
    ''' </summary>
    Private m_IsQtyPat As Boolean
    ''' <summary>
    ''' Prefix at index 0 and suffix at index 1, with "&lt;star&gt;" turned back into a literal
    ''' asterisk; any later parts of the split are not used.
    ''' </summary>
    Private m_Pat() As String
    ''' <summary>
    ''' Length of the prefix, which is where the number starts inside a quantity scan.
    ''' </summary>
    Private m_PatStart As Integer
    ''' <summary>
    ''' Prefix plus suffix length, taken from the scan length to get the number of digits.
    ''' </summary>
    Private m_PatLen As Integer

    ''' <summary>
    ''' Last scanned text, shown again in the labels and the message when no item matches.
    ''' </summary>
    Private m_scanv As String
    ''' <summary>
    ''' Starts True, so the first BinVisible = True changes no control and the designer's panel and
    ''' menu state stays.
    ''' </summary>
    Private m_binvisible As Boolean = True

#End Region

#Region " Keyboard Handleing "

    Private Sub FrmScan_HotKeyPressed(ByVal key As Integer) Handles Me.HotKeyPressed
        ' Key 1 opens View, key 2 sorts, and key 3 opens Detail when that menu is shown and
        ' enabled. Any other key acts as Tab.
        Select Case key
            Case 1
                MuView.Pop()
            Case 2
                MuSort_Click(Me, EventArgs.Empty)
            Case 3
                If Mu.MenuItems.Contains(MuDetail) Then
                    If MuDetail.Enabled Then MuDetail_Click(Me, EventArgs.Empty)
                Else
                    FrmScan_TabPress()
                End If
            Case Else
                FrmScan_TabPress()
        End Select
    End Sub

#End Region

    Private Property BinVisible() As Boolean
        Get
            Return m_binvisible
        End Get
        Set(ByVal value As Boolean)
            ' Only a real change touches the panel and menu, so the caller can assign the same
            ' value again without side effects.
            If m_binvisible <> value Then
                m_binvisible = value
                PanBin.Visible = value
                MuBinFilter.Enabled = value
            End If
        End Set
    End Property

#Region " General Form Functions "

    Public Sub UpdateBinFilter()
        ' Saved before the filters change, because each change can move the combo selection and,
        ' through UpdateBin, overwrite CurrentBin.
        Dim bin As String = Base.CurrentBin
        BSBin.DataSource = Base.Data.BINS
        CmbBin.DataSource = BSBin
        CmbBin.DisplayMember = "NAME"
        CmbBin.ValueMember = "BIN"
        BSBin.Filter = "SITE = ''"
        BSBin.Sort = "ORD"
        Dim bins As String = "SITE = '" & Base.CurrentSite & "'"
        If BSBin.Filter <> bins Then BSBin.Filter = bins
        ' Defaults to the first bin; the loop below replaces it with the last combo row whose BIN
        ' equals the saved bin.
        Dim index As Object = 0
        If BSBin.Count > 0 Then
            BinVisible = True
            Dim i As Integer
            For i = 0 To CmbBin.Items.Count - 1
                Dim row As ScanData.BINSRow = CType(CType(CmbBin.Items(i), System.Data.DataRowView).Row, ScanData.BINSRow)
                If row.BIN = bin Then
                    index = i
                End If
            Next
            ' A failed selection is ignored, and UpdateBin then reads whatever the combo ends up
            ' holding.
            Try
                CmbBin.SelectedIndex = CType(index, Integer)
            Catch ex As Exception
            End Try
        Else
            BinVisible = False
        End If
        ' Always runs last, so CurrentBin matches the final combo state, or is cleared when the
        ' site has no bins.
        UpdateBin()
    End Sub

    Private Sub UpdateBin()
        If m_binvisible Then
            ' If SelectedValue is not a string, for example when the combo has no selection,
            ' CurrentBin becomes empty.
            Try
                Base.CurrentBin = CType(CmbBin.SelectedValue, String)
            Catch ex As Exception
                Base.CurrentBin = String.Empty
            End Try
            UpdateLineFilter()
        Else
            ' With the bin panel hidden no bin applies; the line filter is not rebuilt on this
            ' path.
            Base.CurrentBin = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Appends text to state.sav in the executable's folder and writes no line break itself, so
    ''' each caller supplies its own separator. Any open or write failure is caught and the text is
    ''' lost without notice.
    ''' </summary>
    Friend Shared Sub WriteState(ByVal text As String)
        Dim objWriter As System.IO.StreamWriter = Nothing
        Try
            objWriter = New System.IO.StreamWriter(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) + "\state.sav", True)
            objWriter.Write(text)
        Catch Ex As Exception
        Finally
            ' Close sits in its own Try so that a writer that never opened does not raise an error
            ' out of the Finally.
            Try
                objWriter.Close()
                objWriter = Nothing
            Catch Ex As Exception
            End Try
        End Try
    End Sub

    Private Sub UpdateLineFilter()
        Dim s As String
        ' Worked example with bin B1 and filled rows hidden: "(BIN = 'B1' OR BIN = '') AND CNT <>
        ' QTY", so rows with no bin stay visible in every bin.
        If m_binvisible AndAlso BinFilter Then
            If ShowFilled Then
                s = "BIN = '" & Base.CurrentBin & "' OR BIN = ''"
            Else
                s = "(BIN = '" & Base.CurrentBin & "' OR BIN = '') AND CNT <> QTY"
            End If
        Else
            If ShowFilled Then
                s = String.Empty
            Else
                s = "CNT <> QTY"
            End If
        End If
        ' The filter is reapplied when it changed, and also when no row is current or the current
        ' row has been detached. The current row then resets to the first visible row, or to
        ' Nothing when the view is empty.
        If BS.Filter <> s OrElse CurRow Is Nothing OrElse CurRow.RowState = System.Data.DataRowState.Detached Then
            BS.Filter = s
            If BS.Count > 0 Then
                CurRow = CType(CType(BS(0), System.Data.DataRowView).Row, ScanData.DETAILTOTALRow)
            Else
                CurRow = Nothing
            End If
            Panel3.Refresh()
        End If
    End Sub

    Public Overrides Sub Init(ByVal param As Object)
        MyBase.Init(param)
        If Base.Scanner.IsScanner Then
            ' Scans arrive only on a scanner device, and CleanUp removes this same handler.
            AddHandler Base.Scanner.Scan, AddressOf Scanner_Scan
            Base.Scanner.Enabled(Me) = True
        End If

        UpdateBinFilter()

        ' CleanUp sets the source to Nothing, so it must be reattached on each Init before the
        ' settings below remap the grid column.
        BS.DataSource = Base.Data.DETAILTOTAL

        MuDetailVisible = Not ScanData.LIMode.IsDisabled

        ' DispType is saved as its byte value by CleanUp and read back as an integer; the NAME
        ' value is the default. Each of these setters rebuilds the filter or the column.
        Disp = CType(CInt(Base.GetSetting("DispType", CStr(DispType.NAME))), DispType)
        ShowFilled = CType(Base.GetSetting("ShowFilled", CStr(True)), Boolean)
        BinFilter = CType(Base.GetSetting("BinFilter", CStr(True)), Boolean)

        ' Worked example: pattern "Q*X" splits into {"Q","X"}, so m_PatStart = 1 and m_PatLen = 2.
        ' A scan "Q12X" then yields Substring(1, 2) = "12".
        If ScanData.CurRow.QTYPAT.IndexOf("*") <> -1 Then
            m_IsQtyPat = True
            m_Pat = ScanData.CurRow.QTYPAT.Split(New Char() {"*"c})
            m_Pat(0) = m_Pat(0).Replace("<star>", "*")
            m_Pat(1) = m_Pat(1).Replace("<star>", "*")
            m_PatStart = m_Pat(0).Length
            m_PatLen = m_Pat(1).Length + m_PatStart
        Else
            m_IsQtyPat = False
        End If
        ' The item column's width depends on whether the grid needs a scrollbar.
        Scroll = (DGDetail.VisibleRowCount < BS.Count)
        If BS.Count > 0 Then
            CurRow = CType(CType(BS(0), System.Data.DataRowView).Row, ScanData.DETAILTOTALRow)
        Else
            CurRow = Nothing
        End If

        ' Replays saved scans after the bins, filters and current row are set up, so the replayed
        ' counts land in the live tables.
        StateInit()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' With no reader open, a new session starts: the TX header line is written once and
    ''' StateInProgress stops it from being written again. With a reader, each record is replayed
    ''' into the tables. Any error shows a message with the line count, and the Finally always marks
    ''' the session in progress and closes the reader.
    ''' </summary>
    Friend Shared Sub StateInit()
        If Base.StateReader Is Nothing Then
            If Not Base.StateInProgress Then
                WriteState("TX" & ControlChars.Tab & ScanData.CurRow.TXNID & ControlChars.Tab & ScanData.CurRow.FILENAME)
                Base.StateInProgress = True
            End If
            Return
        End If

        Dim LineCounter As Integer = 1
        Dim ln As String
        Dim cols() As String
        Dim readNext As Boolean
        Try
            ln = Base.StateReader.ReadLine()
            readNext = True
            ' Only SC, CL, DA, DR and LI records are accepted at the top level; any other type,
            ' including TX, ends the replay with an error message.
            Do While Not ln Is Nothing
                LineCounter += 1
                readNext = True
                cols = Split(ln, vbTab)
                Select Case cols(0)
                    Case "SC"
                        '0,    1,   2,    3,   4
                        'SC, NAME, Qty, Site, Bin
                        Base.Data.DETAILTOTAL.FindByNAMEBIN(cols(1), cols(4)).CNT += CType(cols(2), Double)
                        ' Mirrors AddScan: the count is raised first, then a detail entry is added
                        ' for the logged site and bin.
                        Base.Data.DETAIL.AddScan(Base.Data.DETAILTOTAL.FindByNAMEBIN(cols(1), cols(4)), CType(cols(2), Double), cols(3), cols(4))
                    Case "CL"
                        '0,    1,    2,   3
                        'CL, NAME, Site, Bin
                        Base.Data.DETAILTOTAL.FindByNAMEBIN(cols(1), cols(3)).ClearCount(cols(2), cols(3))
                    Case "DA"
                        '0,     1,     2,   3,    4,   5
                        'DA, ItCde, RcNo, Qty, Site, Bin
                        Dim rw As ScanData.LINESRow = Base.Data.LINES.FindByNAMEVALUESITEBIN(cols(1), cols(2), cols(4), cols(5))
                        If Not rw Is Nothing Then
                            rw.CNT += CType(cols(3), Double)
                        Else
                            rw = Base.Data.LINES.AddLINESRow(cols(1), cols(2), CType(cols(3), Double), cols(4), cols(5))
                        End If
                        ' The SA records that follow a DA belong to it. Each SA sets the item's
                        ' total to the LINES row's summed quantity and adds its scan.
                        LineCounter += 1
                        ln = Base.StateReader.ReadLine()
                        cols = Split(ln, vbTab)
                        Do While cols(0) = "SA"
                            '0,     1,   2,    3,   4
                            'SA, ItCde, Qty, Site, Bin
                            Base.Data.DETAILTOTAL.FindByNAMEBIN(cols(1), cols(4)).CNT = CType(rw.GetSumQty(), Decimal)
                            Base.Data.DETAIL.AddScan(Base.Data.DETAILTOTAL.FindByNAMEBIN(cols(1), cols(4)), CType(cols(2), Double), cols(3), cols(4))
                            LineCounter += 1
                            ln = Base.StateReader.ReadLine()
                            cols = Split(ln, vbTab)
                        Loop
                        ' The loop has already read the first line that is not SA, so the outer
                        ' loop must not read again. LineCounter is wound back because that line
                        ' will be counted at the top.
                        readNext = False
                        LineCounter -= 1
                    Case "DR"
                        '0,     1,     2,   3,    4,   5
                        'DR, ItCde, RcNo, Qty, Site, Bin
                        Dim rw As ScanData.LINESRow = Base.Data.LINES.FindByNAMEVALUESITEBIN(cols(1), cols(2), cols(4), cols(5))
                        If Not rw Is Nothing Then
                            ' A removal that is equal to or larger than the row's count deletes
                            ' the LINES row instead of leaving zero or less.
                            If CType(rw.CNT, Double) > CType(cols(3), Double) Then
                                rw.CNT -= CType(cols(3), Double)
                            Else
                                rw.Delete()
                            End If
                        Else
                            ' A DR record must refer to a LINES row that an earlier DA record
                            ' created.
                            Throw New Exception("State Type DR out of sequence")
                        End If
                        LineCounter += 1
                        ln = Base.StateReader.ReadLine()
                        cols = Split(ln, vbTab)
                        ' Each SR recomputes the item's total from LINES for that site and bin and
                        ' then removes the scan from the detail table.
                        Do While cols(0) = "SR"
                            '0,     1,   2,    3,   4
                            'SR, ItCde, Qty, Site, Bin
                            Base.Data.DETAILTOTAL.FindByNAMEBIN(cols(1), cols(4)).CNT = Base.Data.LINES.SumQty(cols(1), cols(3), cols(4))
                            Base.Data.DETAIL.RemoveScan(Base.Data.DETAILTOTAL.FindByNAMEBIN(cols(1), cols(4)), CType(cols(2), Double), cols(3), cols(4))
                            LineCounter += 1
                            ln = Base.StateReader.ReadLine()
                            cols = Split(ln, vbTab)
                        Loop
                        readNext = False
                        LineCounter -= 1
                    ' SA and SR records are valid only right after their DA or DR, where the inner
                    ' loops consume them.
                    Case "SA"
                        Throw New Exception("State Type SA out of sequence")
                    Case "SR"
                        Throw New Exception("State Type SR out of sequence")
                    Case "LI"
                        '0,    1,    2
                        'LI, NAME, Type
                        For Each drw As ScanData.DETAILRow In Base.Data.DETAIL.Select("NAME = '" & cols(1).Replace("'", "''") & "'")
                            Select Case cols(2)
                                Case "L"
                                    drw.LOT = True
                                    drw.SER = False
                                Case "S"
                                    drw.LOT = False
                                    drw.SER = True
                                Case "N"
                                    drw.LOT = False
                                    drw.SER = False
                                Case Else
                                    Throw New Exception("Unrecognized Detail Type: " & cols(2))
                            End Select
                        Next
                        For Each drw As ScanData.DETAILTOTALRow In Base.Data.DETAILTOTAL.Select("Name = '" & cols(1).Replace("'", "''") & "'")
                            Select Case cols(2)
                                Case "L"
                                    drw.LOT = True
                                    drw.SER = False
                                Case "S"
                                    drw.LOT = False
                                    drw.SER = True
                                Case "N"
                                    drw.LOT = False
                                    drw.SER = False
                                Case Else
                                    Throw New Exception("Unrecognized Detail Type: " & cols(2))
                            End Select
                        Next
                    Case Else
                        Throw New Exception("Unrecognized State Transaction Type: " & cols(0))
                End Select
                If readNext Then ln = Base.StateReader.ReadLine()
            Loop
        Catch Ex As Exception
            MsgBox("Error loading state:" & vbNewLine & vbNewLine & Ex.Message & vbNewLine & vbNewLine & "On line " & CStr(LineCounter), , "Error loading state")
        Finally
            ' Set even when replay failed, so a later StateInit writes no second TX header over a
            ' partly restored session.
            Base.StateInProgress = True
            If Not Base.StateReader Is Nothing Then
                Base.StateReader.Close()
                Base.StateReader = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Visibility is shown by whether MuDetail is in the menu, not by its Visible flag, so the
    ''' setter adds or removes it only when that differs.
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

    Protected Overrides Sub CleanUp()
        MyBase.CleanUp()
        If Base.Scanner.IsScanner() Then
            Base.Scanner.Enabled(Me) = False
            RemoveHandler Base.Scanner.Scan, AddressOf Scanner_Scan
        End If

        ' The item is put back into the menu so the next Init starts from the full menu.
        MuDetailVisible = True

        ' These keys and formats are the ones Init reads back.
        Base.SaveSetting("DispType", CStr(CByte(Disp)))
        Base.SaveSetting("ShowFilled", CStr(ShowFilled))
        Base.SaveSetting("BinFilter", CStr(BinFilter))

        BS.Sort = String.Empty
        ' Detaches the grid's data until the next Init reattaches it.
        BS.DataSource = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' Returns True only when a quantity pattern is set, the scan carries its prefix and suffix,
    ''' and the middle parses as an integer. The quantity box is then filled and no item is counted.
    ''' Any other scan returns False and is treated as an item code.
    ''' </summary>
    Private Function QtyScan(ByVal Scan As String) As Boolean
        If m_IsQtyPat Then
            If Scan.StartsWith(m_Pat(0)) AndAlso Scan.EndsWith(m_Pat(1)) Then
                Try
                    NumTxtQty.Value = CType(Integer.Parse(Scan.Substring(m_PatStart, Scan.Length - m_PatLen)), Decimal)
                    Me.Scan1.Text = Scan
                    Me.Scan2.Text = "Qty: " & NumTxtQty.Value
                    Return True
                Catch ex As Exception
                End Try
            End If
        End If
        Return False
    End Function

    Private Sub Scanner_Scan(ByVal source As Object, ByVal e As ScannerBase.IScanner.ScanEventArgs)
        ' A quantity barcode only sets the amount for the next item scan.
        If QtyScan(e.Scan) Then Return

        m_scanv = e.Scan
        Scan1.Text = e.Scan
        Dim row As ScanData.DETAILTOTALRow = Base.Data.DETAILTOTAL.FindByScan(e.Scan)
        ' The row becomes current before counting, so the labels and grid follow the scanned item;
        ' a failing setter is ignored.
        Try
            CurRow = row
        Catch
        End Try
        AddScan(row, GetNumTxtQty)
    End Sub

    Private Function GetNumTxtQty() As Decimal
        ' Zero or a negative amount counts as one unit.
        If NumTxtQty.Value <= 0 Then Return 1
        Return NumTxtQty.Value
    End Function

    ''' <summary>
    ''' A row whose isAutoPrompt is set leaves for the detail form instead of counting here.
    ''' Otherwise the count is added in memory and in the detail table, then logged as an SC record
    ''' so that a replay repeats the same two steps. A Nothing row reports Item Not Found.
    ''' </summary>
    Private Sub AddScan(ByVal scanRow As ScanData.DETAILTOTALRow, ByVal qty As Decimal)
        If Not scanRow Is Nothing Then
            If scanRow.isAutoPrompt Then
                Close(FormsType.Detail, New FrmDetail.DetailPrams(FormsType.Scan, scanRow))
            Else
                scanRow.CNT += qty
                Base.Data.DETAIL.AddScan(scanRow, qty, Base.CurrentSite, Base.CurrentBin)
                StateAdd(scanRow, qty)
                If scanRow.CNT > scanRow.QTY Then
                    MsgBox("Qty is Over", MsgBoxStyle.Information, "Scan")
                End If
                ' The typed quantity applies to a single add only.
                NumTxtQty.Value = 0
                ' Moves on when the row just filled and filled rows are hidden.
                CurRow = GetNewCurrentRow()
            End If
        Else
            Scan1.Text = m_scanv
            MsgBox("Item Not Found: " & m_scanv)
            Scan2.Text = "Item Not Found"
        End If
    End Sub

    Friend Shared Sub StateAdd(ByVal scanRow As ScanData.DETAILTOTALRow, ByVal qty As Decimal)
        ' Each record starts with a line break, and the fields keep the SC order that StateInit
        ' reads: NAME, quantity, site, bin.
        WriteState(vbNewLine & "SC" & ControlChars.Tab & scanRow.NAME & ControlChars.Tab & qty & ControlChars.Tab & Base.CurrentSite & ControlChars.Tab & Base.CurrentBin)
    End Sub

    Private Sub MuDetail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MuDetail.Click
        Close(FormsType.Detail, New FrmDetail.DetailPrams(FormsType.Scan, CurRow))
    End Sub

    Private Sub MuSort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MuSort.Click
        ' Sorts by the column the grid shows, with ORD as the tie-break.
        BS.Sort = DispString & ", ORD"
    End Sub

#Region " Scanning Handleing "

    Private Sub BtX_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The pressed button's caption is its digit; for example "7" appends 7 to the quantity.
        NumTxtQty.AddNumber(CByte(CInt(CType(sender, Control).Text)))
    End Sub

    Private Sub BtBack_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        NumTxtQty.Bksp()
    End Sub

#End Region

    Private Sub BtAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtAdd.Click
        AddScan(CurRow, GetNumTxtQty)
    End Sub

    Private Sub BtClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtClear.Click
        If Not CurRow Is Nothing Then
            ' The clear is applied, then logged as a CL record with the same fields StateInit uses
            ' for ClearCount.
            CurRow.ClearCount(Base.CurrentSite, Base.CurrentBin)
            StateClearRow()
            ' Assigning the row to itself reruns the setter, which refreshes the labels and the
            ' Detail menu state after the count changed.
            CurRow = CurRow
        End If
    End Sub

    Private Sub StateClearRow()
        WriteState(vbNewLine & "CL" & ControlChars.Tab & CurRow.NAME & ControlChars.Tab & Base.CurrentSite & ControlChars.Tab & Base.CurrentBin)
    End Sub


    Private Sub BtCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtCancel.Click
        If MsgBox("Any Changes May Be Lost." & vbNewLine & vbNewLine & "Are You Sure?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            ' The session ends without saving; the log is deleted so that no later Init replays
            ' these scans.
            Base.StateInProgress = False
            If Not Base.StateReader Is Nothing Then
                Base.StateReader.Close()
                Base.StateReader = Nothing
            End If
            System.IO.File.Delete(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) + "\state.sav")
            Close(FormsType.Back, Nothing)
        End If
    End Sub

    Private Sub BtDone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtDone.Click
        ' The file is saved before the log is deleted, so if SaveFile throws, state.sav still
        ' holds the scans.
        ScanData.CurRow.SaveFile()
        Base.StateInProgress = False
        If Not Base.StateReader Is Nothing Then
            Base.StateReader.Close()
            Base.StateReader = Nothing
        End If
        System.IO.File.Delete(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) + "\state.sav")
        Close(FormsType.Back, Nothing)
    End Sub

#Region " View Options "

    ''' <summary>
    ''' Selects which column the grid's item column shows and which two fields the labels show for
    ''' the current row.
    ''' </summary>
    Private Enum DispType As Byte
        NAME
        DSC
        LOC
    End Enum

    Private Sub MuDesc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MuDesc.Click
        Disp = DispType.DSC
    End Sub

    Private Sub MuLoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MuLoc.Click
        Disp = DispType.LOC
    End Sub

    Private Sub MuProd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MuProd.Click
        Disp = DispType.NAME
    End Sub

    Private m_Disp As DispType
    Private Property Disp() As DispType
        Get
            Return m_Disp
        End Get
        Set(ByVal Value As DispType)
            ' Any unknown value falls back to NAME, so DispString and the stored value always
            ' agree. The chosen item's menu entry is disabled and checked, and the other two are
            ' enabled and unchecked.
            m_Disp = Value
            Select Case Value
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
                    m_Disp = DispType.NAME
                    Label1.Text = "Product Code"
                    MuDesc.Enabled = True
                    MuDesc.Checked = False
                    MuLoc.Enabled = True
                    MuLoc.Checked = False
                    MuProd.Enabled = False
                    MuProd.Checked = True
            End Select
            ' The column is remapped to the matching data field; for example LOC maps it to "LOC"
            ' with the label Location.
            DGCItem.MappingName = DispString
            DGCItem.PropertyDescriptor = BS.GetItemProperties(Nothing)(DispString)
        End Set
    End Property

    Private ReadOnly Property DispString() As String
        Get
            Select Case m_Disp
                Case DispType.DSC
                    Return "DSC"
                Case DispType.LOC
                    Return "LOC"
                Case Else
                    Return "NAME"
            End Select
        End Get
    End Property

#End Region

    Private Sub MuShowFilled_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MuShowFilled.Click
        ShowFilled = Not ShowFilled
    End Sub

    Private Property ShowFilled() As Boolean
        Get
            ' The menu's check mark is the only storage for this option.
            Return MuShowFilled.Checked
        End Get
        Set(ByVal Value As Boolean)
            MuShowFilled.Checked = Value
            ' Rebuilds the grid filter whenever the option is set, even to the same value.
            UpdateLineFilter()
        End Set
    End Property

    Private Sub MuBinFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MuBinFilter.Click
        BinFilter = Not BinFilter
    End Sub

    Private Property BinFilter() As Boolean
        Get
            Return MuBinFilter.Checked
        End Get
        Set(ByVal value As Boolean)
            ' The check mark holds the option; the grid filter is rebuilt straight after.
            MuBinFilter.Checked = value
            UpdateLineFilter()
            ' Once the bin filter is off, the combo jumps to the current row's bin. That selection
            ' change runs UpdateBin and rebuilds the filter again.
            If BinVisible AndAlso Not MuBinFilter.Checked _
            AndAlso Not CurRow Is Nothing AndAlso Not String.IsNullOrEmpty(CurRow.BIN) Then
                Try
                    Dim j As Integer
                    For j = 0 To CmbBin.Items.Count - 1
                        If CType(CmbBin.Items(j), System.Data.DataRowView).Item("BIN") = CurRow.BIN Then
                            CmbBin.SelectedIndex = j
                        End If
                    Next
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    Dim m_CurRow As ScanData.DETAILTOTALRow = Nothing

    ''' <summary>
    ''' Setting Nothing clears the labels, disables Add, Clear and Detail, and unselects every grid
    ''' row. Setting a row fills the two labels with the fields the grid column does not show and
    ''' enables the buttons. It then selects only that row in the grid, and when the bin filter is
    ''' off it moves the combo to the row's bin.
    ''' </summary>
    Private Property CurRow() As ScanData.DETAILTOTALRow
        Get
            Return m_CurRow
        End Get
        Set(ByVal Value As ScanData.DETAILTOTALRow)
            If Value Is Nothing Then
                m_CurRow = Nothing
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
                m_CurRow = Value
                Dim i, j As Integer
                ' Finds the row's position in the filtered, sorted view by NAME.
                i = BS.Find("NAME", Value.NAME)
                Select Case m_Disp
                    Case DispType.DSC
                        Scan1.Text = Value.NAME
                        Scan2.Text = Value.LOC
                    Case DispType.LOC
                        Scan1.Text = Value.NAME
                        Scan2.Text = Value.DSC
                    Case Else
                        Scan1.Text = Value.DSC
                        Scan2.Text = Value.LOC
                End Select
                BtAdd.Enabled = True
                BtClear.Enabled = True
                ' Detail is offered once the row has a count, or in auto-prompt mode whatever the
                ' count.
                MuDetail.Enabled = (Value.CNT > 0 OrElse ScanData.LIMode.IsAutoPrompt)
                MuDetail.Text = Value.DetailText
                DGDetail.Select(i)
                ' Guards DGDetail_CurrentCellChanged so that moving the grid's current row here
                ' does not set CurRow again.
                [lock] = True
                If DGDetail.CurrentRowIndex <> i Then
                    DGDetail.CurrentRowIndex = i
                End If
                [lock] = False
                For j = 0 To BS.Count - 1
                    If j <> i Then DGDetail.UnSelect(j)
                Next
                If BinVisible AndAlso Not BinFilter AndAlso Not String.IsNullOrEmpty(CurRow.BIN) Then
                    For j = 0 To CmbBin.Items.Count - 1
                        If CType(CmbBin.Items(j), System.Data.DataRowView).Item("BIN") = CurRow.BIN Then
                            CmbBin.SelectedIndex = j
                            Exit For
                        End If
                    Next
                End If
            End If
        End Set
    End Property

    Private Function GetNewCurrentRow() As ScanData.DETAILTOTALRow
        ' Keeps the current row unless filled rows are hidden and this row is now full, with CNT
        ' equal to QTY. In that case the first row of the view is taken, or Nothing when the view
        ' is empty or that row cannot be read.
        If ShowFilled OrElse CurRow.CNT <> CurRow.QTY Then Return CurRow
        If BS.Count < 1 Then Return Nothing
        Dim x As ScanData.DETAILTOTALRow
        Try
            x = CType(CType(BS(0), System.Data.DataRowView).Row, ScanData.DETAILTOTALRow)
        Catch ex As Exception
            x = Nothing
        End Try
        Return x
    End Function

    Private [lock] As Boolean = False
    ''' <summary>
    ''' Runs for cell changes and clicks. The lock stops re-entry while the CurRow setter moves the
    ''' grid, and a row index outside the view is ignored.
    ''' </summary>
    Private Sub DGDetail_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGDetail.CurrentCellChanged, DGDetail.Click
        If Not [lock] Then
            [lock] = True
            Try
                CurRow = CType(CType(BS(DGDetail.CurrentRowIndex), System.Data.DataRowView).Row, ScanData.DETAILTOTALRow)
            Catch ex As Exception
            End Try
            [lock] = False
        End If
    End Sub

#Region " Navigation "

    Private zone As ZonesType

    ''' <summary>
    ''' Tab cycles from the grid to the quantity box, then Done, then back to the grid. zone is set
    ''' by the GotFocus handlers below.
    ''' </summary>
    Private Sub FrmScan_TabPress() Handles Me.TabPress
        Select Case zone
            Case ZonesType.Grid
                With NumTxtQty
                    .Focus()
                End With
            Case ZonesType.Bt
                DGDetail.Focus()
            Case Else
                BtDone.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' Add, Clear and the quantity box form one focus group for Tab.
    ''' </summary>
    Private Sub ZoneQty_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumTxtQty.GotFocus, BtClear.GotFocus, BtAdd.GotFocus
        zone = ZonesType.Qty
    End Sub

    Private Sub ZoneBt_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtDone.GotFocus, BtCancel.GotFocus
        zone = ZonesType.Bt
    End Sub


    Private Sub ZoneGrid_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGDetail.GotFocus
        zone = ZonesType.Grid
    End Sub

    Private Sub DGDetail_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGDetail.Resize
        Try
            ' The item column takes the width left after the fixed columns, the border, the
            ' scrollbar when one is shown, and a 5-pixel margin.
            DGCItem.Width = DGDetail.Width - SystemInformation.BorderSize.Width - ScrollWidth - DGCCnt.Width - DGCQty.Width - DGCUnt.Width - 5
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UDQty_MoveDown(ByVal sender As Object)
        If BtClear.Enabled Then
            BtClear.Focus()
        End If
    End Sub

    Private Sub UDQty_MoveUp(ByVal sender As Object)
        If BtAdd.Enabled Then
            BtAdd.Focus()
        End If
    End Sub


    ''' <summary>
    ''' Add and Clear move focus between each other and the quantity box, and each skips a button
    ''' that is disabled.
    ''' </summary>
    Private Sub BtAdd_MoveDown(ByVal sender As Object) Handles BtAdd.MoveRight, BtAdd.MoveDown
        NumTxtQty.Focus()
    End Sub

    Private Sub BtAdd_MoveUp(ByVal sender As Object) Handles BtAdd.MoveUp, BtAdd.MoveLeft
        If BtClear.Enabled Then
            BtClear.Focus()
        Else
            NumTxtQty.Focus()
        End If
    End Sub


    Private Sub BtClear_MoveDown(ByVal sender As Object) Handles BtClear.MoveRight, BtClear.MoveDown
        If BtAdd.Enabled Then
            BtAdd.Focus()
        Else
            NumTxtQty.Focus()
        End If
    End Sub

    Private Sub BtClear_MoveUp(ByVal sender As Object) Handles BtClear.MoveUp, BtClear.MoveLeft
        NumTxtQty.Focus()
    End Sub

    ''' <summary>
    ''' Done and Cancel only move to each other, whatever the direction.
    ''' </summary>
    Private Sub BtCancel_MoveDown(ByVal sender As Object) Handles BtCancel.MoveRight, BtCancel.MoveLeft, BtCancel.MoveUp, BtCancel.MoveDown
        BtDone.Focus()
    End Sub


    Private Sub BtDone_MoveDown(ByVal sender As Object) Handles BtDone.MoveRight, BtDone.MoveLeft, BtDone.MoveUp, BtDone.MoveDown
        BtCancel.Focus()
    End Sub

#End Region

#Region " Set Scroll "

    Private m_Scroll As Boolean
    Private ReadOnly Property ScrollWidth() As Integer
        Get
            ' Counts the scrollbar's width only when the grid has more rows than it can show.
            If m_Scroll Then
                Return Base.ScrollWidth
            End If
            Return 0
        End Get
    End Property

    Private Property Scroll() As Boolean
        Get
            Return m_Scroll
        End Get
        Set(ByVal Value As Boolean)
            ' Resizes the columns only on a change, so repeated list events do not trigger a
            ' relayout.
            If m_Scroll <> Value Then
                m_Scroll = Value
                DGDetail_Resize(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    Private Sub BS_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles BS.ListChanged
        Select Case e.ListChangedType
            ' Only changes to the number of rows can change whether a scrollbar is needed.
            Case System.ComponentModel.ListChangedType.ItemAdded, System.ComponentModel.ListChangedType.ItemDeleted, System.ComponentModel.ListChangedType.Reset
                Scroll = (DGDetail.VisibleRowCount < BS.Count)
        End Select
    End Sub

#End Region

    Private Sub CmbBin_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbBin.SelectedIndexChanged
        ' Each user or code change to the selected bin updates CurrentBin and the grid filter.
        UpdateBin()
    End Sub

    Private Shared Function StateExists() As Boolean
        ' Checks the same state.sav path that WriteState appends to and Done and Cancel delete.
        Return System.IO.File.Exists(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) + "\state.sav")
    End Function

End Class
