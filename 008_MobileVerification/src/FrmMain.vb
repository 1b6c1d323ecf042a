' Runs the main menu screen. It lists transactions sorted by reference in one combo box and, when
' any sites exist, sites in a second combo box. It stacks four buttons in a panel, reads a barcode
' to pick a site or a transaction, and offers to recover from a state.sav file left beside the
' executable. Init binds the data, restores the last transaction and site, and clears m_lock so
' selection changes take effect. CleanUp unbinds, detaches the scanner and sets m_lock again, so
' the two must be called in pairs.
Imports ScannerBase
Imports System.IO

Imports Microsoft.WindowsCE.Forms

Public Class FrmMain

    ''' <summary>
    ''' TXNID of the transaction last sent to scanning; Init reselects it, and a failed load clears
    ''' it so it is not reselected.
    ''' </summary>
    Private m_lasttxn As String = String.Empty
    ''' <summary>
    ''' Site that was current before the site list is refreshed for a newly selected transaction,
    ''' used to reselect it afterwards.
    ''' </summary>
    Private m_lastsite As String = String.Empty
    ''' <summary>
    ''' Site saved by CleanUp and written back to Base.CurrentSite by Init.
    ''' </summary>
    Private m_lasttxnsite As String = String.Empty
    ''' <summary>
    ''' Starts True so selection events raised while the constructor and Init rebind the combo boxes
    ''' are ignored; Init clears it last and CleanUp sets it again.
    ''' </summary>
    Private m_lock As Boolean = True

#Region " Web Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Label1.Text = This.Transaction & ":"
        BtGet.Text = "Get " & This.Transaction & "s"
        BtSend.Text = "Send " & This.Transaction & "s"

        ' REFN is both the sort key and the displayed text, while TXNID is the value that Init and
        ' LoadState match on.
        BS.DataSource = Base.Data.TRANS
        BS.Sort = "REFN"
        CmbTxn.DataSource = BS

        CmbTxn.DisplayMember = "REFN"
        CmbTxn.ValueMember = "TXNID"

    End Sub

#End Region

#Region "Private Variables"
    ''' <summary>
    ''' Defaults until LoadSettings reads the first settings line; the start and stop strings wrap a
    ''' scanned code for the second lookup in Scanner_Scan.
    ''' </summary>
    Private m_BCFont As Boolean = True
    Private m_BCFStart As String = "*"
    Private m_BCFStop As String = "*"

    ''' <summary>
    ''' Filled from the second settings line; they stay as default Color values if that line is
    ''' missing or short.
    ''' </summary>
    Private m_NSFore As Color
    Private m_NSBack As Color
    Private m_CFore As Color
    Private m_CBack As Color
    Private m_OFore As Color
    Private m_OBack As Color
#End Region

#Region "Menu item models"
    ''' <summary>
    ''' The setter acts only on a change, so starting True means only a later False removes the
    ''' office item.
    ''' </summary>
    Private m_moidv As Boolean = True

#End Region

#Region "Resize Controls"
    Private Sub PanBt_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PanBt.Resize
        ' Panel width less a 6 pixel margin, floored at zero so a narrow panel never gives a
        ' negative width.
        Dim wid As Integer = Min0(Me.PanBt.Width - 6)
        If Me.BtGet.Width <> wid Then
            Me.BtGet.Width = wid
            Me.BtExit.Width = wid
            Me.BtScan.Width = wid
            Me.BtSend.Width = wid
        End If

        ' Splits the panel height into four equal slots, so a height of 200 gives slots of 50.
        wid = Me.PanBt.Height >> 2
        ' Gap is an eighth of a slot minus 4, floored, plus 4, so it is never below 4. For a slot
        ' of 50: 50>>3=6, 6-4=2, +4=6, and the button height is 50-6-8=36, +8=44.
        Dim buf As Integer = Min0((wid >> 3) - 4) + 4
        Me.BtGet.Height = Min0(wid - buf - 8) + 8

        ' Exit sits in the last slot and takes the gap as well, so it reaches the bottom of the
        ' panel.
        Me.BtExit.Height = Me.BtGet.Height + buf
        Me.BtExit.Top = wid * 3

        Me.BtScan.Height = Me.BtGet.Height
        Me.BtScan.Top = wid

        Me.BtSend.Height = Me.BtGet.Height
        Me.BtSend.Top = wid * 2
    End Sub

    Private Function Min0(ByVal x As Integer) As Integer
        If x > 0 Then
            Return x
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Looks for state.sav in the executable's folder, the same path CheckSavedState and LoadState
    ''' build.
    ''' </summary>
    Private Shared Function StateExists() As Boolean
        Return File.Exists(Path.GetDirectoryName( _
            System.Reflection.Assembly.GetExecutingAssembly().Location _
        ) & "\state.sav")
    End Function

#End Region

#Region "Main Buttons"
    Private Sub BtGet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtGet.Click
        ' Same target as BtSend's non-IO branch, but the second argument is True here and False
        ' there.
        Close(FormsType.IO, True)
    End Sub

    Private Sub BtScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtScan.Click
        Dim row As ScanData.TRANSRow = Nothing
        ' Yes recovers the saved work, No continues with the selected transaction (the file is
        ' already deleted), and Cancel does nothing.
        Select Case CheckSavedState()
            Case MsgBoxResult.Yes
                LoadState()
            Case MsgBoxResult.No
                Try
                    ' With nothing selected the cast chain throws, and the Catch shows the
                    ' message.
                    row = CType(CType(CmbTxn.SelectedItem, DataRowView).Row, ScanData.TRANSRow)
                    row.LoadFile()
                    ' Recorded before closing so Init reselects this transaction when the form
                    ' comes back.
                    m_lasttxn = row.TXNID
                    If WKeys Then
                        Me.Close(FormsType.ScanKey, Nothing)
                    Else
                        Me.Close(FormsType.Scan, Nothing)
                    End If
                Catch ex As Exception
                    m_lasttxn = String.Empty
                    MsgBox(ex.Message)
                End Try
        End Select

    End Sub

    Private Sub BtSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtSend.Click
        ' IO and OUT transaction types go to the list form; every other type goes to the IO form.
        If TranType = DataTran.TranType.IO Or TranType = DataTran.TranType.OUT Then
            Me.Close(FormsType.List, False)
        Else
            Me.Close(FormsType.IO, False)
        End If
    End Sub

    Private Sub BtExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtExit.Click
        Me.Close(FormsType.None, Nothing)
    End Sub
#End Region

    ''' <summary>
    ''' Key 1 opens settings; every other hotkey acts as a Tab press.
    ''' </summary>
    Private Sub FrmMain_HotKeyPressed(ByVal key As Integer) Handles Me.HotKeyPressed
        Select Case key
            Case 1
                Me.MuSettings_Click(Me, EventArgs.Empty)
            Case Else
                FrmMain_TabPress()
        End Select
    End Sub

    ''' <summary>
    ''' Tab cycles the transaction combo, then the site combo if shown, then the Scan or Get button,
    ''' and from any other control back to the transaction combo.
    ''' </summary>
    Private Sub FrmMain_TabPress() Handles Me.TabPress
        If Me.CmbTxn.Focused Then
            If SiteVisable Then
                Me.CmbSites.Focus()
            Else
                Me.BtSend_MoveUp(Me)
            End If
        ElseIf Me.CmbSites.Focused Then
            Me.BtSend_MoveUp(Me)
        Else
            Me.CmbTxn.Focus()
        End If
        Return
    End Sub

#Region "Navagation Buttons"
    ''' <summary>
    ''' Arrow keys walk Get, Scan, Send and Exit in a ring, skipping Scan when it is disabled.
    ''' </summary>
    Private Sub BtGet_MoveDown(ByVal sender As Object) Handles BtGet.MoveDown, _
        BtGet.MoveRight
        If BtScan.Enabled Then
            BtScan.Focus()
        Else
            BtSend.Focus()
        End If
    End Sub

    Private Sub BtGet_MoveUp(ByVal sender As Object) Handles BtGet.MoveLeft, _
        BtGet.MoveUp
        BtExit.Focus()
    End Sub

    Private Sub BtScan_MoveDown(ByVal sender As Object) Handles BtScan.MoveDown, _
        BtScan.MoveRight
        BtSend.Focus()
    End Sub

    Private Sub BtScan_MoveUp(ByVal sender As Object) Handles BtScan.MoveLeft, _
        BtScan.MoveUp
        BtGet.Focus()
    End Sub

    Private Sub BtSend_MoveDown(ByVal sender As Object) Handles BtSend.MoveDown, _
        BtSend.MoveRight
        BtExit.Focus()
    End Sub

    Private Sub BtSend_MoveUp(ByVal sender As Object) Handles BtSend.MoveLeft, _
        BtSend.MoveUp
        If BtScan.Enabled Then
            BtScan.Focus()
        Else
            BtGet.Focus()
        End If
    End Sub

    Private Sub BtExit_MoveDown(ByVal sender As Object) Handles BtExit.MoveDown
        BtGet.Focus()
    End Sub

    Private Sub BtExit_MoveUp(ByVal sender As Object) Handles BtExit.MoveUp
        BtSend.Focus()
    End Sub

#End Region

#Region "TXN Combobox"
    ''' <summary>
    ''' An empty combo cannot be used, so focus goes on to Get.
    ''' </summary>
    Private Sub CmbTxn_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbTxn.GotFocus
        If CmbTxn.Items.Count = 0 Then
            BtGet.Focus()
        End If
    End Sub

    Private Sub CmbTxn_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbTxn.SelectedIndexChanged
        ' Scan works only with a selected transaction.
        BtScan.Enabled = (Not CmbTxn.SelectedIndex = -1)
    End Sub

#End Region

    Public Overrides Sub Init(ByVal param As Object)
        MyBase.Init(param)

        ' Only sites with ONT set are offered, ordered by ORD then NAME.
        BSSites.DataSource = Base.Data.Sites
        BSSites.Sort = "ORD, NAME"
        BSSites.Filter = "ONT = True"

        CmbSites.DataSource = BSSites
        CmbSites.DisplayMember = "NAME"
        CmbSites.ValueMember = "SITE"

        ' Updates are suspended while the transaction table is refilled so the combo box is not
        ' redrawn or rebound row by row.
        CmbTxn.BeginUpdate()
        BS.SuspendBinding()
        Base.Data.TRANS.Fill()
        ' Counts every site row, not only the filtered ones; a False result hides the site panel
        ' and clears the current site.
        SiteVisable = Base.Data.Sites.Rows.Count > 0
        BS.ResumeBinding()
        ' Under Mono the refilled box shows the first row without selecting it.
        CmbTxn.SelectedIndex = BS.Position

        ' Searches by TXNID; the loop does not stop at a match, so the last matching index wins,
        ' and items that fail to compare are skipped.
        If Not String.IsNullOrEmpty(Me.m_lasttxn) Then
            Dim i As Integer
            For i = 0 To CmbTxn.Items.Count - 1
                Try
                    If CType(CmbTxn.Items.Item(i), DataRowView).Item("TXNID") = Me.m_lasttxn Then
                        CmbTxn.SelectedIndex = i
                    End If
                Catch ex As Exception
                End Try
            Next
        End If

        CmbTxn.EndUpdate()

        'setup the settings should not update unless the page is opened
        LoadSettings()

        ' The office ID menu item appears only for IN transactions.
        Me.MuOfficeIdVisible = TranType = DataTran.TranType.IN

        ' The handler added here is removed in CleanUp; an Init without a CleanUp would attach it
        ' twice.
        If Scanner.IsScanner Then
            AddHandler Scanner.Scan, New IScanner.ScanEventHandler(AddressOf Scanner_Scan)
            Scanner.Enabled(Me) = True
        End If

        ' Unlocked before the site is restored and the change handler is called by hand, because
        ' events raised during the refill were ignored.
        m_lock = False
        Base.CurrentSite = m_lasttxnsite

        Me.CmbTxn_SelectedValueChanged(Me, EventArgs.Empty)

        ' With mtimer True the tick re-enables the timer; calling it now fills the power bar
        ' straight away.
        Me.mtimer = True
        Me.Timer_Tick(Me, EventArgs.Empty)

        ' Asked last, once the form is fully bound, so a recovery closes the form from a
        ' consistent state.
        If CheckSavedState() = MsgBoxResult.Yes Then
            LoadState()
        End If
    End Sub

    ''' <summary>
    ''' Returns No when there is no file, so BtScan goes on normally. No deletes the file so the
    ''' question is not repeated, and Cancel keeps it so the user is asked again on the next Init or
    ''' Scan press.
    ''' </summary>
    Private Function CheckSavedState() As MsgBoxResult
        If StateExists() Then
            Dim re As MsgBoxResult = MsgBox("We have detected that the program " & _
                                            "was closed without saving your previous work." & vbCrLf & vbCrLf & "Recover?", _
                                            MsgBoxStyle.YesNoCancel, "Unsaved work detected")
            If re = MsgBoxResult.No Then
                File.Delete(Path.GetDirectoryName( _
                    System.Reflection.Assembly.GetExecutingAssembly().Location _
                ) & "\state.sav")
            End If
            Return re
        End If
        Return MsgBoxResult.No
    End Function

    Private Sub LoadState()
        Try
            m_lasttxn = String.Empty
            StateReader = New StreamReader(Path.GetDirectoryName( _
                System.Reflection.Assembly.GetExecutingAssembly().Location _
            ) & "\state.sav")
            ' The first line is tab separated: the marker TX, then a TXNID, so "TX", tab, "42"
            ' looks up transaction "42".
            Dim st() As String = Split(StateReader.ReadLine, vbTab)
            ' String.Compare returns nonzero for any other marker, which converts to True and
            ' raises the error.
            If String.Compare(st(0), "TX") Then
                Throw New Exception("Invalid Save State Data")
            End If
            ScanData.CurRow = Base.Data.TRANS.FindByTXNID(st(1))
            ScanData.CurRow.LoadFile()
            m_lasttxn = st(1)
            ' Picks between the two scan forms, as BtScan_Click does.
            If WKeys Then
                Me.Close(FormsType.ScanKey, Nothing)
            Else
                Me.Close(FormsType.Scan, Nothing)
            End If
        Catch ex As Exception
            MsgBox("Error loading state:" & vbCrLf & ex.Message, , "Error loading state")
            If Not StateReader Is Nothing Then
                StateReader.Close()
            End If
        End Try
    End Sub


#Region "Visable Menus"

    ''' <summary>
    ''' Adds or removes the menu item only when the value changes, so the item is never added twice.
    ''' </summary>
    Private Property MuOfficeIdVisible() As Boolean
        Get
            Return Me.m_moidv
        End Get
        Set(ByVal Value As Boolean)
            If m_moidv <> Value Then
                m_moidv = Value
                If Value Then
                    Mu.MenuItems.Add(MuOffice)
                Else
                    Mu.MenuItems.Remove(MuOffice)
                End If
            End If
        End Set
    End Property
#End Region


    Protected Overrides Sub CleanUp()
        MyBase.CleanUp()

        ' Unbinding the site combo can raise its selection event and change the current site, so
        ' the site is saved first and written back afterwards.
        Dim site As String = Base.CurrentSite
        BSSites.Sort = String.Empty
        BSSites.DataSource = Nothing
        CmbSites.DataSource = Nothing
        Base.CurrentSite = site

        If Scanner.IsScanner Then
            Scanner.Enabled(Me) = False
            RemoveHandler Scanner.Scan, AddressOf Scanner_Scan
        End If

        ' mtimer is cleared first so a tick already running does not turn the timer back on.
        mtimer = False
        Timer.Enabled = False

        Me.m_lock = True
        Me.m_lasttxnsite = Base.CurrentSite
    End Sub

    ''' <summary>
    ''' SETTINGS.txt holds CRLF separated lines. The first line is a Boolean, a start string and a
    ''' stop string; the second is six ARGB integers, such as -16777216 for opaque black. A missing
    ''' file, a read failure or a short line keeps the current values, while an unparsable value
    ''' throws from Boolean.Parse or Integer.Parse.
    ''' </summary>
    Public Sub LoadSettings()
        Dim fil As String = Path.Combine(ScanData.DataDir, "SETTINGS.txt")
        If Not File.Exists(fil) Then
            Return
        End If

        Dim str() As String = Nothing
        Dim sr As StreamReader = Nothing

        Try
            sr = New StreamReader(fil)
            str = Split(sr.ReadToEnd(), vbCrLf)
        Catch ex As Exception
        End Try

        If Not sr Is Nothing Then
            sr.Close()
        End If

        Dim tsp() As String

        If Not str Is Nothing Then
            Dim tmp As String
            'this is the bcf
            If str.Length > 0 Then
                tmp = str(0)
                tsp = tmp.Split(vbTab)
                If tsp.Length >= 3 Then
                    m_BCFont = Boolean.Parse(tsp.GetValue(0))
                    m_BCFStart = tsp.GetValue(1)
                    m_BCFStop = tsp.GetValue(2)
                End If
                tsp = Nothing
                'these are the colors
                If str.Length > 1 Then
                    tmp = str(1)
                    tsp = tmp.Split(vbTab)
                    If tsp.Length >= 6 Then
                        m_NSFore = Color.FromArgb(Integer.Parse(tsp.GetValue(0)))
                        m_NSBack = Color.FromArgb(Integer.Parse(tsp.GetValue(1)))
                        m_CFore = Color.FromArgb(Integer.Parse(tsp.GetValue(2)))
                        m_CBack = Color.FromArgb(Integer.Parse(tsp.GetValue(3)))
                        m_OFore = Color.FromArgb(Integer.Parse(tsp.GetValue(4)))
                        m_OBack = Color.FromArgb(Integer.Parse(tsp.GetValue(5)))
                    End If
                    tsp = Nothing
                End If
            End If
        End If
    End Sub

#Region "Barcode Scanner Code"

    ''' <summary>
    ''' A scan is tried in order as a site name, an exact reference, a reference wrapped in the
    ''' start and stop strings, and finally the nearest reference not above it.
    ''' </summary>
    Private Sub Scanner_Scan(ByVal source As Object, ByVal e As IScanner.ScanEventArgs)
        If Not e.Scan Is Nothing AndAlso e.Scan.Length > 0 Then
            Dim i As Integer
            ' A site name is matched only while sites are shown and a transaction is selected; the
            ' first name equal to the scan is selected and handling stops.
            If SiteVisable Then
                If CmbTxn.SelectedIndex >= 0 Then
                    For i = 0 To CmbSites.Items.Count - 1
                        If CmbSites.GetItemText(CmbSites.Items(i)) = e.Scan Then
                            CmbSites.SelectedIndex = i
                            Return
                        End If
                    Next
                End If
            End If

            Dim dataT As ScanData.TRANSDataTable = CType(CType(CmbTxn.DataSource, BindingSource).DataSource, ScanData.TRANSDataTable)

            Try
                ' Setting Text selects the item with that reference; any exception falls through
                ' to the wrapped lookup.
                CmbTxn.Text = dataT.FindByREFN(e.Scan).REFN
            Catch exi As Exception
                Try
                    ' Rethrowing skips the wrapped lookup, so with start and stop set to "*" a
                    ' scan of 1234 would otherwise be tried as *1234*.
                    If Not m_BCFont Then
                        Throw exi
                    End If
                    CmbTxn.Text = dataT.FindByREFN(m_BCFStart & e.Scan & m_BCFStop).REFN
                Catch ex As Exception
                    ' A scan that is not a number while the references are compared as numbers,
                    ' or a scan with no invoice listed, selects nothing.
                    Try
                        ' Compares as decimals by default; if wrapping is on and any reference
                        ' carries the start and stop strings, the comparison becomes
                        ' case-insensitive text with those strings trimmed.
                        Dim iComp As IComparer = New NumericComparer

                        If m_BCFont Then
                            'we do the tricky find next in bcf
                            For Each row As ScanData.TRANSRow In dataT.Rows
                                If row.REFN.StartsWith(m_BCFStart) AndAlso _
                                    row.REFN.EndsWith(m_BCFStop) Then
                                    iComp = New IgnoreBCFComparer(m_BCFStart, m_BCFStop)
                                    Exit For
                                End If
                            Next
                        End If

                        ' The search is seeded with the first combo item; an empty combo throws
                        ' here, and nothing is selected.
                        Dim res As String = CType(CType(CmbTxn.Items(0), DataRowView).Row, ScanData.TRANSRow).REFN

                        For Each row As ScanData.TRANSRow In dataT.Rows
                            ' Keeps the largest reference not above the scan. For references 100,
                            ' 200 and 300 and a scan of 250, the result becomes 100, then 200, and
                            ' 300 is skipped. The second test replaces a seed that lies above the
                            ' scan.
                            If iComp.Compare(e.Scan, row.REFN) >= 0 Then
                                If iComp.Compare(row.REFN, res) >= 0 OrElse _
                                    iComp.Compare(e.Scan, res) < 0 Then
                                    res = row.REFN
                                End If
                            End If
                        Next
                        CmbTxn.Text = res
                    Catch
                    End Try
                End Try
            End Try
            dataT = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Converts both sides to Decimal, so "9" sorts before "12.5"; non-numeric text throws.
    ''' </summary>
    Private Class NumericComparer
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Return System.Convert.ToDecimal(x).CompareTo( _
                        System.Convert.ToDecimal(y))
        End Function
    End Class

    ''' <summary>
    ''' CChar takes only the first character of each string, and TrimStart and TrimEnd remove every
    ''' repeat of it, so "*00123*" becomes "00123"; the rest compares as text, so "9" sorts after
    ''' "12".
    ''' </summary>
    Private Class IgnoreBCFComparer
        Implements IComparer
        Private m_start As String = "*"
        Private m_stop As String = "*"

        Sub New(ByVal strStart As String, ByVal strStop As String)
            m_start = strStart
            m_stop = strStop
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

            Return CaseInsensitiveComparer.Default.Compare( _
                        x.ToString.TrimStart(CChar(m_start)).TrimEnd(CChar(m_stop)), _
                        y.ToString.TrimStart(CChar(m_start)).TrimEnd(CChar(m_stop)))

        End Function
    End Class

#End Region

    Private Sub MuSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuSettings.Click
        Me.Close(FormsType.Settings, Nothing)
    End Sub

    ''' <summary>
    ''' Ignored while m_lock is set. Otherwise it shows the selected transaction's customer, date
    ''' and status, colours the status, and refreshes the sites.
    ''' </summary>
    Private Sub CmbTxn_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbTxn.SelectedValueChanged
        If Not m_lock Then

            Dim row As DataRowView = CType(Me.CmbTxn.SelectedItem, DataRowView)
            Dim oRow As ScanData.TRANSRow = Nothing

            If Not row Is Nothing Then
                oRow = CType(row.Row, ScanData.TRANSRow)
            End If
            If Not oRow Is Nothing Then
                Me.LblCustomer.Text = oRow.WHO
                Me.LblDate.Text = oRow.TDATE
                Me.LblStatus.Text = oRow.STATUS
                Select Case oRow.STATUS
                    ' Completed and "Over" use the loaded colour pairs; any other status shows
                    ' default text on white.
                    Case Base.This.Completed
                        LblStatus.ForeColor = Me.m_CFore
                        LblStatus.BackColor = Me.m_CBack
                    Case "Over"
                        LblStatus.ForeColor = Me.m_OFore
                        LblStatus.BackColor = Me.m_OBack
                    Case Else
                        LblStatus.ForeColor = SystemColors.ControlText
                        LblStatus.BackColor = Color.FromArgb(255, 255, 255)
                End Select

                If Me.SiteVisable Then
                    ' The site is remembered before UpdateOnTxn rebuilds the list, then reselected
                    ' by SITE value, with the last match winning.
                    Me.m_lastsite = Base.CurrentSite
                    CmbSites.BeginUpdate()
                    BSSites.SuspendBinding()

                    Base.Data.Sites.UpdateOnTxn(oRow)

                    BSSites.ResumeBinding()

                    If Not String.IsNullOrEmpty(Me.m_lastsite) Then
                        Dim i As Integer
                        For i = 0 To CmbSites.Items.Count - 1
                            If CType(CmbSites.Items.Item(i), DataRowView).Item("SITE") = Me.m_lastsite Then
                                CmbSites.SelectedIndex = i
                            End If
                        Next
                    End If

                    CmbSites.EndUpdate()
                End If
            Else
                ' Without a selected row the detail labels are blanked.
                Me.LblCustomer.Text = String.Empty
                Me.LblDate.Text = String.Empty
                Me.LblStatus.Text = String.Empty
            End If

        End If
    End Sub

    ''' <summary>
    ''' Controls whether Timer_Tick turns the timer back on; Init sets it and CleanUp clears it.
    ''' </summary>
    Private mtimer As Boolean
    ''' <summary>
    ''' Starts True and the setter acts only on a change, so an Init with no sites hides the panel
    ''' and clears the current site.
    ''' </summary>
    Private m_sv As Boolean = True

    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer.Tick
        ' The timer stays off while the power level is read, so ticks do not overlap.
        Me.Timer.Enabled = False
        PBPower.Value = Power.GetPower(False)
        Me.Timer.Enabled = mtimer
    End Sub

    Private Property SiteVisable() As Boolean
        Get
            Return Me.m_sv
        End Get
        Set(ByVal Value As Boolean)
            If Value <> m_sv Then
                m_sv = Value
                PanSite.Visible = Value
                If Not Value Then
                    Base.CurrentSite = String.Empty
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' A value that cannot convert to a string clears the current site instead.
    ''' </summary>
    Private Sub CmbSites_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbSites.SelectedIndexChanged
        If SiteVisable Then
            Try
                Base.CurrentSite = CStr(CmbSites.SelectedValue)
            Catch ex As Exception
                Base.CurrentSite = String.Empty
            End Try
        End If
    End Sub

    Private Sub MuView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuView.Click
        ' Same target as BtSend for IO and OUT types, but with True as the second argument.
        Me.Close(FormsType.List, True)
    End Sub

    Private Sub MuOffice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuOffice.Click
        Me.Close(FormsType.OfficeID, Nothing)
    End Sub

End Class
