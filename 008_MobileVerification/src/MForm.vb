' Provides an exception that turns Win32 error codes into readable text, and a base form for
' Windows CE screens. The form hides itself on creation, sets up the soft input panel and six
' hardware buttons, and turns Tab, function keys and application-key presses into the TabPress and
' HotKeyPressed events or a keyboard toggle. Its Pan control is sized to the space the input panel
' leaves, using the m_ip flag that IPEnabled, IP_EnabledChanged and NewFormHeight share. A close
' request is cancelled and sent through Close, which runs the CleanUp hook and passes the next
' FormsType to Base.ShowForm.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Microsoft.WindowsCE.Forms
Imports System.Text

Public Class WindowsException
    Inherits Exception
    Private m_en As Integer

    Private Enum FormatMessageFlags As Integer
        FORMAT_MESSAGE_FROM_SYSTEM = &H1000
    End Enum

    <DllImport("coredll.dll", EntryPoint:="FormatMessageW", ExactSpelling:=True, SetLastError:=True, CharSet:=CharSet.Unicode)> _
Private Shared Function FormatMessage(ByVal dwflags As FormatMessageFlags, _
            ByVal lpsrc As IntPtr, ByVal dwMessageID As Integer, _
            ByVal dwLanguageID As Integer, _
            ByVal lpbuffer As StringBuilder, _
            ByVal nsize As Integer, ByVal args As IntPtr()) As Integer

    End Function

    Public Sub New()
        ' Reads the last Win32 error, so this constructor must run straight after the failing call
        ' to a function declared with SetLastError, before any other call replaces the value.
        Me.New(System.Runtime.InteropServices.Marshal.GetLastWin32Error())
    End Sub

    Public Sub New(ByVal [error] As Integer)
        MyBase.New(GetWindowsErrorMessage([error]))
        m_en = [error]
    End Sub

  
    ''' <summary>
  ''' Convert a WIN32 numeric error code to a text explanation.
  ''' </summary>
    Public Shared Function GetWindowsErrorMessage(ByVal e As Integer) As String

        Dim sb As New StringBuilder(1024)
        ' FormatMessage returns the count of characters written, so zero means the system has no
        ' text for the code; Trim drops surrounding whitespace such as a trailing line break.
        If (0 <> FormatMessage(FormatMessageFlags.FORMAT_MESSAGE_FROM_SYSTEM, IntPtr.Zero, e, 0, sb, sb.Capacity, Nothing)) Then
            Return sb.ToString().Trim
        End If

        Select Case e
            Case &H2EE2 ' WININET_TIMEOUT
                Return "The request has timed out."
            Case &H2EE5 ' WININET_INVALID_URL
                Return "The URL is invalid."
            Case &H2EED ' WININET_BAD_USERNAME
                Return "The username is incorrect."
            Case &H2EEE ' WININET_BAD_PASSWORD
                Return "The supplied password is incorrect."
            Case &H2EFD ' WININET_CANNOT_CONNECT
                Return "The attempt to connect to the server failed."
            Case &H2EFF ' WININET_CONNECTION_RESET
                Return "The connection with the server has been reset."
            Case Else
                ' A code with no system text and no entry above is shown in decimal and
                ' eight-digit hex, e.g. 12345 gives "WIN32 Error #: 12345 (0x00003039)".
                Return String.Format("WIN32 Error #: {0} (0x{1})", e.ToString, e.ToString("X8"))
        End Select
    End Function

    Public ReadOnly Property WIN32ErrorNumber() As Integer

        Get
            Return Me.m_en
        End Get
    End Property

End Class
Public Class MForm

#Region "Events"
    Public Delegate Sub HotKeyPressedEventHandler(ByVal key As Integer)
    Public Event HotKeyPressed As HotKeyPressedEventHandler
    Public Delegate Sub TabPressEventHandler()
    Public Event TabPress As TabPressEventHandler
#End Region

    ''' <summary>
    ''' Target form used when Close gets no argument; set through DefaultClose.
    ''' </summary>
    Private m_dc As FormsType = FormsType.Main
    Protected once As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Hide()

        InitDevice()

        Base.UpdateSplash()

    End Sub

    ''' <summary>
    ''' The -2 default is a sentinel meaning "use DefaultClose"; FormsType.None asks for
    ''' confirmation, and a No answer returns before CleanUp, so nothing changes.
    ''' </summary>
    Protected Sub Close(Optional ByVal frm As FormsType = CType(-2, FormsType), Optional ByVal Parm As Object = Nothing)
        If frm = CType(-2, FormsType) Then frm = m_dc
        If frm = FormsType.None Then
            If MsgBox("Are You Sure?", MsgBoxStyle.YesNo, "Exiting") = MsgBoxResult.No Then Return

        End If
        ' The subclass releases its resources first, then after a 20 ms pause the next form is
        ' shown, and only then is this one hidden and Closed raised; the instance is hidden, not
        ' disposed.
        CleanUp()
        Threading.Thread.Sleep(20)
        Base.ShowForm(frm, Parm)
        Me.Hide()
        MyBase.OnClosed(EventArgs.Empty)
    End Sub
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)
        If Not e.Cancel Then
            ' Each close request that no handler cancelled is cancelled here and routed through
            ' Close, so the window is hidden and navigation happens instead of disposal.
            e.Cancel = True
            Close()
        End If
    End Sub


    Public Property DefaultClose() As FormsType
        Get
            Return m_dc
        End Get
        Set(ByVal Value As FormsType)
            m_dc = Value
        End Set

    End Property

    Public Overridable Sub Init(ByVal param As Object)
        ' Init puts the form in its starting layout: the keyboard is turned off, so Pan gets the
        ' closed-keyboard height, and focus goes to FocusControl when one is set.
        If Not IsPPC() Then Me.Location = New Point(0, 0)
        Me.Focus()
        Me.IPEnabled = False
        Pan.Height = Me.NewFormHeight
        If Not Me.FocusControl Is Nothing Then
            Me.FocusControl.Focus()
        End If
    End Sub

    Protected Overridable Sub CleanUp()
    End Sub

    Protected Overridable Sub OnIPEnabledChanged()
    End Sub

    Private m_fc As Control
    Public Property FocusControl() As Control
        Get
            Return Me.m_fc
        End Get
        Set(ByVal value As Control)
            Me.m_fc = value
        End Set
    End Property

   
    Private Sub MuKey_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MuKey.Click
        Me.IPEnabled = Not Me.IPEnabled
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        Select Case e.KeyCode
            Case Keys.Tab
                RaiseEvent TabPress()
                e.Handled = True
            Case Keys.F1
                Me.IPEnabled = Not Me.IPEnabled
                e.Handled = True
            Case Keys.F2 To Keys.F24
                ' HotKeyPressed indices count from F1, so F2 sends 1 and F24 sends 23; OnKeyPress
                ' numbers application keys the same way.
                RaiseEvent HotKeyPressed(e.KeyCode - Keys.F1)
                e.Handled = True
            Case Keys.None
                e.Handled = True
                ' Writing True again reapplies the stored state to the input panel.
                If Me.IPEnabled Then
                    Me.IPEnabled = True
                End If
            Case Else
                MyBase.OnKeyDown(e)
        End Select

    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)

        MyBase.OnGotFocus(e)
        If Not Me.m_fc Is Nothing AndAlso Me.m_fc.Enabled Then
            Me.m_fc.Focus()
        End If

    End Sub
#Region "Initialize Device"
    ' Main procedures
    Private Sub IP_EnabledChanged(ByVal sender As Object, ByVal e As EventArgs) Handles IP.EnabledChanged
        ' Only the form on top reacts, so hidden forms do not resize Pan or reset the panel.
        If Not Me Is Base.TopForm Then Return
        Try
            ' When the panel differs from the wanted state m_ip it is forced back, which raises
            ' this event again; on that pass the states match, so Pan is resized and the subclass
            ' hook runs.
            If Me.m_ip <> IP.Enabled Then
                IP.Enabled = Me.m_ip
            Else
                Pan.Height = Me.NewFormHeight
                Me.OnIPEnabledChanged()
            End If
        Catch ex As Exception
            'There was a proble with the form being disposed by the surounding container
            ' this is to allow it to just exit with err = 0 rather than throw an unhandled exeption.
            ' just this once ignore the unhandeled exception
        End Try
        Me.Focus()
    End Sub

    Protected WithEvents IP As InputPanel
    ''' <summary>
    ''' Six buttons, indices 0 to 5; an element can stay Nothing if creating it threw.
    ''' </summary>
    Protected HB(5) As HardwareButton

    Private Sub InitDevice()

        ' Start with a readable screen
        If IsPPC() Then
            Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Else
            Me.MaximizeBox = False
            Pan.Top = SystemInformation.MenuHeight + 2
        End If

        ' SIP and HKF control panel
        Try
            Me.IP = New InputPanel
            ' A failure here is swallowed, which can leave IP Nothing; IPEnabled and NewFormHeight
            ' catch errors from using it.
            Me.IP.Enabled = False
        Catch ex As Exception
        End Try
        ' The hard button bar combination don't load correctly on the desktop
        ' and they are invisible to C# and VB.Net on the Desktop
        For ctr As Integer = 0 To 5
            Try
                Me.HB(ctr) = New HardwareButton
                Me.HB(ctr).AssociatedControl = Me
                ' Maps index 0 to ApplicationKey1, 1 to ApplicationKey2 and so on up to the sixth
                ' key.
                Me.HB(ctr).HardwareKey = Microsoft.WindowsCE.Forms.HardwareKeys.ApplicationKey1 + ctr
            Catch ex As Exception
            End Try
        Next

    End Sub

    Private Sub SetHotKeys()
        For Each hHB As HardwareButton In HB
            hHB.AssociatedControl = Me
        Next
    End Sub
#End Region

#Region "Unique Form Variables"
    Private m_ip As Boolean
    Protected Property IPEnabled() As Boolean
        Get
            Return m_ip
        End Get
        Set(ByVal value As Boolean)
            ' m_ip is stored before touching the panel, so the wanted state is kept even when the
            ' panel is missing, and IP_EnabledChanged compares against it.
            m_ip = value
            Try
                Me.IP.Enabled = value
            Catch ex As Exception
                ' Just ignore
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Example: client height 320, Pan.Top 20 and keyboard closed give 320 - 40 = 280. With an 80-high
    ''' panel open, the result is 320 - 80 - 60 = 180.
    ''' </summary>
    Protected ReadOnly Property NewFormHeight() As Integer
        Get
            If Me.m_ip Then
                Try
                    Return Me.ClientSize.Height - Me.IP.Bounds.Height - (Me.Pan.Top * 3)
                Catch ex As Exception
                    ' Reached when the panel bounds cannot be read, e.g. when IP is Nothing; the
                    ' closed-keyboard formula is used instead.
                    Return Me.ClientSize.Height - (Me.Pan.Top * 2)
                End Try
            Else
                Return Me.ClientSize.Height - (Me.Pan.Top * 2)
            End If
        End Get
    End Property
#End Region
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Select Case Asc(e.KeyChar)
            Case HardwareKeys.ApplicationKey1
                Me.IPEnabled = Not Me.IPEnabled
                e.Handled = True
            Case HardwareKeys.ApplicationKey2 To HardwareKeys.ApplicationKey6
                ' ApplicationKey2 sends 1 up to ApplicationKey6 sending 5, matching the F2-based
                ' numbering in OnKeyDown.
                RaiseEvent HotKeyPressed(Asc(e.KeyChar) - HardwareKeys.ApplicationKey1)
                e.Handled = True
            Case Else
                MyBase.OnKeyPress(e)
        End Select

    End Sub

    Public Function IsPPC() As Boolean

        Const SPI_GETPLATFORMTYPE As Integer = 257

        Dim s As New StringBuilder(256)
        ' SPI_GETPLATFORMTYPE writes the platform name into the buffer; the call runs on every
        ' check, and only an exact "PocketPC" match returns True.
        MForm.SystemParamtersInfo(SPI_GETPLATFORMTYPE, s.Capacity, s, 0)
        Return (s.ToString = "PocketPC")

    End Function
    <DllImport("Coredll.dll", EntryPoint:="SystemParametersInfoW", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True)> _
    Private Shared Function SystemParamtersInfo( _
            ByVal cmd As Integer, _
            ByVal strlen As Integer, _
            ByVal strplat As System.Text.StringBuilder, _
            ByVal fWinIni As Integer) As Boolean

    End Function
End Class
