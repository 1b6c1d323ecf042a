' Opens a menu-bar item from code by simulating a stylus tap on it. Pop checks that the item has a
' native menu handle, GetLoc estimates the item's screen position from its siblings' text, and
' DoTap scales that point into absolute mouse coordinates and sends a press and release through
' mouse_event. The form passed to the constructor locates the menu bar when the device is not a
' Pocket PC.
Imports System.Runtime.InteropServices
Imports System.Drawing

Public Class PopMenu
    Inherits MenuItem
    Private m_pf As Form
#Region "Constants"

    Private Const MOUSEEVENTF_ABSOLUTE = &H8000
    Private Const MOUSEEVENTF_LEFTDOWN = &H2
    Private Const MOUSEEVENTF_LEFTUP = &H4
    Private Const MOUSEEVENTF_MIDDLEDOWN = &H20
    Private Const MOUSEEVENTF_MIDDLEUP = &H40
    Private Const MOUSEEVENTF_MOVE = &H1
    Private Const MOUSEEVENTF_RIGHTDOWN = &H8
    Private Const MOUSEEVENTF_RIGHTUP = &H10
#End Region

    Public Sub New(ByVal pf As Form)
        MyBase.New()
        m_pf = pf
    End Sub

#Region "Public Functions"
    Private ReadOnly Property GetHandle() As IntPtr

        Get
            ' Reads a non-public field named m_hmnu by reflection; a zero result, from a missing
            ' field, a wrong type or a failed read, makes Pop do nothing.
            Dim fi As System.Reflection.FieldInfo = Me.GetType().GetField("m_hmnu", System.Reflection.BindingFlags.GetField Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.IgnoreCase)
            If Not fi Is Nothing AndAlso fi.FieldType.Equals(GetType(IntPtr)) Then
                Try
                    Return CType(fi.GetValue(Me), IntPtr)
                Catch ex As Exception
                    ' just ignore - please don't log or anything like that, no resource access allowed
                End Try
            End If
            Return IntPtr.Zero
        End Get
    End Property
#End Region

#Region "Private Sub"

    Public Sub [Pop]()
        DoPop()
    End Sub

    Private ReadOnly Property SCREEN_TO_MOUSE_X() As Integer
        Get
            ' Scales pixels into the 0 to 65535 absolute mouse range, e.g. 65535 \ 240 = 273 on a
            ' 240-pixel-wide screen.
            If System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width = 0 Then Return &H111 Else _
               Return 65535 \ System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
        End Get
    End Property

    Private ReadOnly Property SCREEN_TO_MOUSE_Y() As Integer
        Get
            If System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width = 0 Then Return &HCC Else _
               Return 65535 \ System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
        End Get
    End Property

    Private Function GetLoc() As Point
        Dim Pad As Integer = 4
        Dim f As Font = Nothing
        Dim spacer As Integer = 8
        f = New Font("Tahoma", 9, FontStyle.Bold)
        Dim y As Integer
        If Me.IsPPC Then
            spacer = 12
            Pad = 4
            ' On Pocket PC the menu bar is at the bottom, so y is half a menu height above the
            ' screen bottom, e.g. 320 - 26 / 2 = 307.
            y = CInt(Screen.PrimaryScreen.Bounds.Height - SystemInformation.MenuHeight / 2)
        Else
            spacer = 14
            Pad = 6
            Dim pt As Point = m_pf.PointToScreen(New Point(0, 0))
            ' Elsewhere y is half a menu height below the form's client origin on screen.
            y = CInt(pt.Y + SystemInformation.MenuHeight / 2)
        End If

        Dim b As Bitmap = Nothing
        Dim g As Graphics = Nothing
        Try
            ' The 1 x 1 bitmap only supplies a Graphics for MeasureString.
            b = New Bitmap(1, 1)
            g = Graphics.FromImage(b)

            ' x starts at Pad, adds text length times spacer for each item before this one, then
            ' half this item's measured width; on Pocket PC a "File" item in front gives 4 + 4 *
            ' 12 = 52 plus that half width. If the item is not found, the function ends without a
            ' Return and yields Point (0, 0).
            For Each mnu As MenuItem In Me.Parent.MenuItems

                If mnu Is Me Then
                    Pad += CInt(g.MeasureString(mnu.Text, f).Width / 2)
                    Return New Point(Pad, y)
                End If
                Pad += mnu.Text.Length * spacer

            Next


        Finally
            If Not f Is Nothing Then
                f.Dispose()
                f = Nothing
            End If
            If Not g Is Nothing Then
                g.Dispose()
                g = Nothing
            End If
            If Not b Is Nothing Then
                b.Dispose()
                b = Nothing
            End If
        End Try

    End Function

    Private Sub DoTap(ByVal p As Point)

        Call DoTap(p.X, p.Y)

    End Sub

    Private Sub DoTap(ByVal x As Integer, ByVal y As Integer)

        Try
            ' The press is sent with the absolute flag at the scaled point; the release has no
            ' absolute flag and zero offsets, so it lands where the press did. Failures are
            ' swallowed.
            mouse_event(MOUSEEVENTF_LEFTDOWN + MOUSEEVENTF_ABSOLUTE, (x * Me.SCREEN_TO_MOUSE_X), (y * Me.SCREEN_TO_MOUSE_Y), 0, 0)
            mouse_event(MOUSEEVENTF_LEFTUP, 0, 0, 0, 0)
        Catch ex As Exception

        End Try
    End Sub
#End Region
    Private Function IsPPC() As Boolean

        Const SPI_GETPLATFORMTYPE As Integer = 257

        Dim s As New System.Text.StringBuilder(256)
        SystemParamtersInfo(SPI_GETPLATFORMTYPE, s.Capacity, s, 0)
        Return (s.ToString = "PocketPC")

    End Function
    Private Sub DoPop()
        If Not Me.GetHandle.Equals(IntPtr.Zero) Then
            Me.DoTap(Me.GetLoc())
        End If
    End Sub

    <DllImport("Coredll.dll", EntryPoint:="SystemParametersInfoW", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True)> _
    Private Shared Function SystemParamtersInfo( _
            ByVal cmd As Integer, _
            ByVal strlen As Integer, _
            ByVal strplat As System.Text.StringBuilder, _
            ByVal fWinIni As Integer) As Boolean

    End Function

#Region "Win32 API Calls"
    <DllImport("coredll.dll", EntryPoint:="mouse_event", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Sub mouse_event(ByVal dwFlags As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal dwData As Integer, ByVal dwExtraInfo As Integer)

    End Sub

#End Region
End Class
