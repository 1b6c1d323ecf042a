' Edits the lot, serial or plain values recorded against one detail row. A binding source over
' LINES is filtered to the row's name, and to the current site and bin when set, and feeds the
' grid. Typing or scanning a value selects the matching line or enables adding a new one. Adds and
' removes change line counts, and for auto-prompt rows the detail count is then set to the lines'
' total. Each add, remove and mode change is appended as a tab-separated record to state.sav
' beside the executable. Init must run before the handlers because nearly all of them read ir, and
' CleanUp detaches the scanner and the shared count handler.
Imports System.IO
Public Class FrmDetail
    Inherits MForm

    ''' <summary>
    ''' Binds the grid through BS sorted by VALUE, so the row indexes that BS.Find returns are the
    ''' grid rows that SetSel selects.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BS.DataSource = Base.Data.LINES
        DGLI.DataSource = BS
        BS.Sort = "VALUE"
    End Sub
    ''' <summary>
    ''' Declared WithEvents so the row's CntChanged and QtyChanged events refresh Label6 and Label5.
    ''' </summary>
    Private WithEvents ir As ScanData.DETAILTOTALRow
    ''' <summary>
    ''' Argument for Init: ft becomes DefaultClose and row becomes ir.
    ''' </summary>
    Public Structure DetailPrams
        Public ft As FormsType
        Public row As ScanData.DETAILTOTALRow
        Public Sub New(ByVal t As FormsType, ByVal r As ScanData.DETAILTOTALRow)
            ft = t
            row = r
        End Sub
    End Structure
    Private m_isqty As Boolean
    ''' <summary>
    ''' When true, the count column maps to CNT and is shown; an empty mapping name hides it. The
    ''' grid is then resized so the value column takes the freed width.
    ''' </summary>
    Private Property IsQty() As Boolean
        Get
            Return m_isqty
        End Get
        Set(ByVal value As Boolean)
            m_isqty = value
            If value Then DGCCnt.MappingName = "CNT" Else DGCCnt.MappingName = ""
            DGLI_Resize(DGLI, EventArgs.Empty)
        End Set
    End Property
    ''' <summary>
    ''' Sum of line quantities for this item, site and bin, set by LICntChanged and compared with
    ''' ir.CNT to decide whether Add is allowed.
    ''' </summary>
    Private total As Decimal
    Public Overrides Sub Init(ByVal param As Object)
        MyBase.Init(param)
        Me.DefaultClose = CType(param, DetailPrams).ft
        ir = CType(param, DetailPrams).row
        If (String.IsNullOrEmpty(Base.CurrentSite)) Then
            ' Single quotes are doubled so a name such as O'Neil becomes 'O''Neil' and cannot
            ' break the filter expression.
            BS.Filter = "NAME = '" & ir.NAME.Replace("'", "''") & "'"
            LblItem.Text = ir.NAME
        Else
            BS.Filter = "NAME = '" & ir.NAME.Replace("'", "''") & "' AND " _
                      & "SITE = '" & Base.CurrentSite.Replace("'", "''") & "'"
            LblItem.Text = ir.NAME & " @ " & Base.Data.Sites.FindBySITE(Base.CurrentSite).Name
        End If
        If (Not String.IsNullOrEmpty(Base.CurrentBin)) Then
            BS.Filter &= " AND BIN = '" & Base.CurrentBin.Replace("'", "''") & "'"
        End If

        ir_CntChanged()
        ir_QtyChanged()
        ' While m_loading is set, MuLI_Click does not write the mode back to ir, because here it
        ' only mirrors the row's own flags.
        m_loading = True
        If ir.IsLot Then
            MuLI_Click(MuLILot, EventArgs.Empty)
        ElseIf ir.IsSer Then
            MuLI_Click(MuLISer, EventArgs.Empty)
        Else
            MuLI_Click(MuLINone, EventArgs.Empty)
        End If
        m_loading = False
        If Base.Scanner.IsScanner Then
            AddHandler Base.Scanner.Scan, New ScannerBase.IScanner.ScanEventHandler(AddressOf Scanner_Scan)
            Base.Scanner.Enabled(Me) = True
        End If
        ' Called directly because assigning an already empty text may not raise TextChanged, and
        ' this call is what disables Add and Remove and clears lrow.
        TxtValue.Text = String.Empty
        TxtValue_TextChanged(TxtValue, EventArgs.Empty)
        Scroll = DGLI.VisibleRowCount < BS.Count
        SetSel(0)
        ' The event is shared, so it must be detached in CleanUp; otherwise it would keep calling
        ' LICntChanged after ir has been set to Nothing.
        AddHandler ScanData.LINESDataTable.LICntChanged, AddressOf LICntChanged
        LICntChanged()
    End Sub
    ''' <summary>
    ''' Chooses the list mode from the row's flags combined with ScanData.LIMode, under m_loading so
    ''' the choice is not written back to the row.
    ''' </summary>
    Private Sub SetLIViewMode()
        m_loading = True
        If ir.LOT AndAlso ScanData.LIMode.IsLot Then
            MuLI_Click(MuLILot, EventArgs.Empty)
        ElseIf ir.SER AndAlso ScanData.LIMode.IsSerial Then
            MuLI_Click(MuLISer, EventArgs.Empty)
        Else
            MuLI_Click(MuLINone, EventArgs.Empty)
        End If
        m_loading = False
    End Sub
    Protected Overrides Sub CleanUp()
        MyBase.CleanUp()
        If Base.Scanner.IsScanner Then
            Base.Scanner.Enabled(Me) = False
            RemoveHandler Base.Scanner.Scan, New ScannerBase.IScanner.ScanEventHandler(AddressOf Scanner_Scan)
        End If
        RemoveHandler ScanData.LINESDataTable.LICntChanged, AddressOf LICntChanged
        ' Runs after the handlers are removed, so no scan or count event reaches a form whose ir
        ' is Nothing.
        ir = Nothing
    End Sub
    ''' <summary>
    ''' The quantity column is shown in lot mode, or when ir is set and LINES reports quantities for
    ''' this name and site. IsQty is assigned only on change, which avoids a needless resize.
    ''' </summary>
    Private Sub SetQty()
        Dim v As Boolean
        If Not MuLILot.Checked AndAlso ( _
            ir Is Nothing _
            OrElse Not CType(ir.Table.DataSet, ScanData).LINES.HasQty(ir.NAME, Base.CurrentSite)) _
         Then v = False Else v = True
        If IsQty <> v Then IsQty = v
    End Sub
    Private Sub LICntChanged()
        SetQty()
        total = CType(ir.Table.DataSet, ScanData).LINES.SumQty(ir.NAME, Base.CurrentSite, Base.CurrentBin)
        Label2.Text = CStr(total)
    End Sub
    ''' <summary>
    ''' Setting the text runs TextChanged, which looks up the value and sets lrow and MuAdd before
    ''' the add is attempted.
    ''' </summary>
    Private Sub Scanner_Scan(ByVal source As Object, ByVal e As ScannerBase.IScanner.ScanEventArgs)
        TxtValue.Text = e.Scan
        If MuAdd.Enabled Then
            MuAdd_Click(source, e)
        Else
            MsgBox(e.Scan & " could not be added.", MsgBoxStyle.Critical, "Scan")
        End If
    End Sub

    Private Sub FrmDetail_HotKeyPressed(ByVal key As Integer) Handles Me.HotKeyPressed
        Select Case key
            Case MForm.HotKey.Add
                If MuAdd.Enabled Then MuAdd_Click(Me, EventArgs.Empty)
            Case MForm.HotKey.Remove
                If MuRemove.Enabled Then MuRemove_Click(Me, EventArgs.Empty)
            Case MForm.HotKey.Done
                MuDone_Click(Me, EventArgs.Empty)
            ' Any other hot key toggles focus the same way Tab does.
            Case Else : FrmDetail_TabPress()

        End Select
    End Sub
    ''' <summary>
    ''' Re-entrancy guard: SetSel sets CurrentRowIndex, which raises CurrentCellChanged and would
    ''' call back into this handler.
    ''' </summary>
    Dim m_gridSelecting As Boolean
    Private Sub DGLI_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGLI.Click, DGLI.CurrentCellChanged
        If m_gridSelecting Then Exit Sub
        m_gridSelecting = True
        SetSel(DGLI.CurrentRowIndex)
        m_gridSelecting = False
    End Sub
    Private Sub DGLI_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGLI.Resize
        Try
            If IsQty Then
                ' Value width is grid width minus border, scroll bar if shown, count column and a
                ' 4 pixel margin; for example 240 - 1 - 13 - 50 - 4 = 172.
                DGCValue.Width = DGLI.Width - System.Windows.Forms.SystemInformation.BorderSize.Width - ScrollWidth _
                               - DGCCnt.Width - 4
            Else
                DGCValue.Width = DGLI.Width - System.Windows.Forms.SystemInformation.BorderSize.Width - ScrollWidth _
                               - 4
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Selects only the given index. With -1, or any index outside 0 to Count-1, every row is
    ''' unselected and the text is left unchanged.
    ''' </summary>
    Private Sub SetSel(ByVal row As Integer)
        For i As Integer = 0 To BS.Count - 1
            If i = row Then
                DGLI.Select(i)
                DGLI.CurrentRowIndex = i
                Dim s As String = CType(CType(BS(i), System.Data.DataRowView)("VALUE"), String)
                ' Written only when it differs, so selecting a row does not raise TextChanged
                ' again with the same text.
                If TxtValue.Text <> s Then TxtValue.Text = s
            Else
                DGLI.UnSelect(i)
            End If
        Next
        TxtValue.Focus()
    End Sub
    Private Sub TxtValue_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TxtValue.KeyDown
        Select Case e.KeyCode
            Case Keys.Up
                If DGLI.CurrentRowIndex > 0 Then SetSel(DGLI.CurrentRowIndex - 1)
                ' Marked handled so the arrows move the grid selection and not the text caret;
                ' moves stop at the first and last rows.
                e.Handled = True
            Case Keys.Down
                If DGLI.CurrentRowIndex < BS.Count - 1 Then SetSel(DGLI.CurrentRowIndex + 1)
                e.Handled = True
            Case Keys.Enter
                If MuAdd.Enabled Then MuAdd_Click(sender, e)
        End Select
    End Sub
    ''' <summary>
    ''' Line matching the typed value, or Nothing when none matches; Add increments its count and
    ''' Remove decrements it.
    ''' </summary>
    Private lrow As ScanData.LINESRow = Nothing
    Private Sub TxtValue_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtValue.TextChanged
        ' SetSel below may overwrite the text, which would re-enter this handler without this
        ' guard.
        If m_textSelecting Then Exit Sub
        If TxtValue.Text.Trim.Length = 0 Then
            MuAdd.Enabled = False
            MuRemove.Enabled = False
            lrow = Nothing
        Else
            Try
                Dim row As Integer = BS.Find("VALUE", TxtValue.Text.Trim)
                m_textSelecting = True
                SetSel(row)
                m_textSelecting = False
                If row < 0 Then
                    ' A new value may be added while total is below the detail count, or at any
                    ' time for auto-prompt rows, except in None mode. With total 4 and CNT 5, Add
                    ' is enabled.
                    MuAdd.Enabled = (total < ir.CNT OrElse ir.isAutoPrompt) AndAlso Not MuLINone.Checked
                    MuRemove.Enabled = False
                    lrow = Nothing
                Else
                    ' An existing value gets more only in quantity mode; otherwise each value can
                    ' be counted once.
                    MuAdd.Enabled = IsQty AndAlso (total < ir.CNT OrElse ir.isAutoPrompt) AndAlso Not MuLINone.Checked
                    MuRemove.Enabled = True
                    lrow = CType(CType(BS(row), System.Data.DataRowView).Row, ScanData.LINESRow)
                End If

            Catch ex As Exception
                MuAdd.Enabled = False
                MuRemove.Enabled = False
                lrow = Nothing
            End Try
        End If
    End Sub
    Private Sub MuDone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MuDone.Click
        Close()
    End Sub
    ''' <summary>
    ''' Quantity for one add or remove: the NumTxt value in quantity mode, with zero or negative
    ''' entries treated as 1, and 1 otherwise.
    ''' </summary>
    Private Function GetUDScanQty() As Decimal
        If IsQty Then
            If NumTxt.Value <= 0 Then
                Return 1
            End If
            Return NumTxt.Value
        Else
            Return 1
        End If
    End Function
    Private Sub MuRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MuRemove.Click
        If Not lrow Is Nothing Then
            ' The record is written before the count changes. A line with CNT 3 removed by 1 keeps
            ' CNT 2; a line with CNT 1 is deleted.
            StateRemove(lrow.NAME, lrow.VALUE, GetUDScanQty())
            If lrow.CNT > GetUDScanQty() Then
                lrow.CNT -= GetUDScanQty()
            Else
                lrow.Delete()
            End If
            NumTxt.Value = 0
            ' For auto-prompt rows, a detail count above the lines' total is lowered to match.
            If ir.isAutoPrompt AndAlso ir.CNT > total Then
                UpdateDetailCnt(False)
            End If
        End If
        TxtValue_TextChanged(sender, e)
    End Sub
    Private Sub StateRemove(ByVal name As String, ByVal val As String, ByVal qty As Decimal)
        ' DR record fields: name, value, quantity, site, bin.
        WriteState(vbCrLf & "DR" & vbTab & name & vbTab & val & vbTab & qty _
                   & vbTab & Base.CurrentSite & vbTab & Base.CurrentBin)
    End Sub
    Private Sub MuAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MuAdd.Click
        If Not lrow Is Nothing Then
            lrow.CNT += GetUDScanQty()
        Else
            ' A new line takes the trimmed text, the quantity and the current site and bin.
            Base.Data.LINES.AddLINESRow(ir.NAME, TxtValue.Text.Trim, GetUDScanQty(), Base.CurrentSite, Base.CurrentBin)
        End If
        StateAdd(ir.NAME, TxtValue.Text.Trim, GetUDScanQty())
        NumTxt.Value = 0
        ' For auto-prompt rows, a total above the detail count raises the count to match.
        If ir.isAutoPrompt AndAlso total > ir.CNT Then
            UpdateDetailCnt(True)
        End If
        TxtValue_TextChanged(sender, e)
    End Sub
    Private Sub StateAdd(ByVal name As String, ByVal val As String, ByVal qty As Decimal)
        WriteState(vbCrLf & "DA" & vbTab _
                   & name & vbTab _
                   & val & vbTab _
                   & qty & vbTab _
                   & Base.CurrentSite & vbTab _
                   & Base.CurrentBin)
    End Sub
    ''' <summary>
    ''' Sets the detail count to the lines' total and records the difference as a detail-level scan
    ''' add or remove, so the stored scans follow the count.
    ''' </summary>
    Private Sub UpdateDetailCnt(ByVal [add] As Boolean)
        ' Example: total 7 and CNT 5 give diff 2, which is added as a scan. Total 3 and CNT 5 give
        ' -2: RemoveScan receives 2, and so does the SR record.
        Dim diff As Decimal = total - ir.CNT
        ir.CNT = total
        If diff >= 0 Then
            Base.Data.DETAIL.AddScan(ir, diff, Base.CurrentSite, Base.CurrentBin)
            StateAdd(ir.NAME, diff)
            ' Only a warning is shown; the count stays above the quantity.
            If ir.CNT > ir.QTY Then
                MsgBox("Qty is Over", MsgBoxStyle.Information, "Scan")
            End If
        Else
            Base.Data.DETAIL.RemoveScan(ir, -diff, Base.CurrentSite, Base.CurrentBin)
            StateRemove(ir.NAME, -diff)
        End If
    End Sub
    ''' <summary>
    ''' SA record fields: name, quantity, site, bin, with no value, unlike DA.
    ''' </summary>
    Private Sub StateAdd(ByVal name As String, ByVal qty As Decimal)
        WriteState(vbCrLf & "SA" & vbTab _
                   & name & vbTab _
           & qty & vbTab _
           & Base.CurrentSite & vbTab _
           & Base.CurrentBin)
    End Sub
    ''' <summary>
    ''' SR record fields, as for SA; the quantity passed in is the positive difference.
    ''' </summary>
    Private Sub StateRemove(ByVal name As String, ByVal qty As Decimal)
        WriteState(vbCrLf & "SR" & vbTab _
                   & name & vbTab _
        & qty & vbTab _
        & Base.CurrentSite & vbTab _
        & Base.CurrentBin)
    End Sub
    Private Sub FrmDetail_TabPress() Handles Me.TabPress
        If TxtValue.Focused Then DGLI.Focus() Else TxtValue.Focus()
    End Sub
    Dim m_Scroll As Boolean
    ''' <summary>
    ''' Width reserved for the scroll bar, which is non-zero only while the grid has more rows than
    ''' it can show.
    ''' </summary>
    Private ReadOnly Property ScrollWidth() As Integer
        Get
            If m_Scroll Then
                Return Base.ScrollWidth
            Else
                Return 0
            End If
        End Get
    End Property
    Private Property Scroll() As Boolean
        Get
            Return m_Scroll
        End Get
        Set(ByVal value As Boolean)
            ' Resizes only on an actual change.
            If m_Scroll <> value Then
                m_Scroll = value
                DGLI_Resize(Me, EventArgs.Empty)
            End If
        End Set
    End Property
    Private Sub BS_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs) Handles BS.ListChanged
        Select Case e.ListChangedType
            ' Adding, deleting or resetting rows can make the scroll bar appear or disappear, so
            ' the value column width is recomputed.
            Case System.ComponentModel.ListChangedType.Reset, System.ComponentModel.ListChangedType.ItemAdded, System.ComponentModel.ListChangedType.ItemDeleted
                Scroll = DGLI.VisibleRowCount < BS.Count
        End Select
    End Sub
    Dim m_loading As Boolean = False
    ''' <summary>
    ''' The three mode items act like radio buttons: the chosen one is checked and disabled, so it
    ''' cannot be chosen again. Lot mode shrinks the grid to make room for Label7 and NumTxt.
    ''' </summary>
    Private Sub MuLI_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MuLILot.Click, MuLISer.Click, MuLINone.Click
        MuLILot.Checked = sender Is MuLILot
        MuLILot.Enabled = sender IsNot MuLILot
        MuLISer.Checked = sender Is MuLISer
        MuLISer.Enabled = sender IsNot MuLISer
        MuLINone.Checked = sender Is MuLINone
        MuLINone.Enabled = sender IsNot MuLINone
        If sender Is MuLILot Then
            DGLI.Height = Pan.Height - DGLI.Top - Label4.Height - Label7.Height - TxtValue.Height - 9
            Label3.Top = DGLI.Bottom + 2
            Label4.Top = DGLI.Bottom + 2
            Label5.Top = DGLI.Bottom + 2
            Label6.Top = DGLI.Bottom + 2
            Label7.Visible = True
            NumTxt.Visible = True
            StateLIChanged(ir.NAME, "L")
        Else
            Label7.Visible = False
            NumTxt.Visible = False
            ' Reset so a quantity entered in lot mode is not used after the field is hidden.
            NumTxt.Value = 0
            DGLI.Height = Pan.Height - DGLI.Top - Label4.Height - TxtValue.Height - 4
            Label3.Top = DGLI.Bottom + 2
            Label4.Top = DGLI.Bottom + 2
            Label5.Top = DGLI.Bottom + 2
            Label6.Top = DGLI.Bottom + 2
            If sender Is MuLISer Then
                StateLIChanged(ir.NAME, "S")
            Else
                StateLIChanged(ir.NAME, "N")
            End If
        End If
        ' Button states, the quantity column and the caption are refreshed after the mode changes,
        ' because MuAdd depends on MuLINone.
        TxtValue_TextChanged(sender, e)
        SetQty()
        SetText()
        ' Only a user's choice is written back to the row's lot and serial flags.
        If Not m_loading Then
            If ir.LOT <> MuLILot.Checked Then ir.UpdateLot(MuLILot.Checked)
            If ir.SER <> MuLISer.Checked Then ir.UpdateSer(MuLISer.Checked)
        End If
    End Sub
    Private Sub StateLIChanged(ByVal name As String, ByVal type As String)
        ' LI record: name and mode letter, L, S or N.
        WriteState(vbCrLf & "LI" & vbTab & name & vbTab & type)
    End Sub
    Private Sub SetText()
        If MuLILot.Checked Then
            Text = "Lot Numbers"
        ElseIf MuLISer.Checked Then
            Text = "Serial Numbers"
        Else
            Text = "Disabled"
        End If
    End Sub
    Private m_muLotV As Boolean = True
    ''' <summary>
    ''' Adds or removes the lot menu item only on change, so it is never added twice.
    ''' </summary>
    Private Property MuLILotVisible() As Boolean
        Get
            Return m_muLotV
        End Get
        Set(ByVal value As Boolean)
            If m_muLotV <> value Then
                m_muLotV = value
                If value Then
                    MULIType.MenuItems.Add(MuLILot)
                Else
                    MULIType.MenuItems.Remove(MuLILot)
                End If
            End If
        End Set
    End Property
    Private m_muSerV As Boolean = True
    Private Property MuLISerVisible() As Boolean
        Get
            Return m_muSerV
        End Get
        Set(ByVal value As Boolean)
            If m_muSerV <> value Then
                m_muSerV = value
                If value Then
                    MULIType.MenuItems.Add(MuLISer)
                Else
                    MULIType.MenuItems.Remove(MuLISer)
                End If
            End If
        End Set
    End Property
    Private m_textSelecting As Boolean
    Private Sub ir_CntChanged() Handles ir.CntChanged
        Label6.Text = CStr(ir.CNT)
    End Sub
    Private Sub ir_QtyChanged() Handles ir.QtyChanged
        Label5.Text = CStr(ir.QTY)
    End Sub

    ''' <summary>
    ''' Appends, not overwrites, to state.sav in the executable's directory. Write errors are
    ''' ignored, and Close is wrapped separately because the stream stays Nothing when opening
    ''' fails.
    ''' </summary>
    Private Shared Sub WriteState(ByVal text As String)
        Dim stream As StreamWriter = Nothing
        Try
            stream = New StreamWriter(Path.GetDirectoryName( _
                System.Reflection.Assembly.GetExecutingAssembly.Location) & "\state.sav", True)
            stream.Write(text)
        Catch ex As Exception
        Finally
            Try
                stream.Close()
                stream = Nothing
            Catch ex As Exception
            End Try
        End Try
    End Sub
End Class
