''' <summary>
''' Edits and stores the transfer settings (transfer type, FTP host, user, password, port, the
''' ChPass flag and the scan-keys flag) and tests the FTP or S3 connection. Init copies the shared
''' values into the controls, BtSave writes back only the ones that changed, and CleanUp detaches
''' the scanner handler that Init attached, so the two must stay paired. Scanned barcodes with a
''' two-digit prefix fill single fields. The selected transfer type shows the FTP or S3 panel and
''' resizes the scrolling panel. The FTP and S3 user and password boxes mirror each other, and the
''' S3 test reads and writes credentials as a string kept in the S3Cred setting.
''' </summary>
Public Class FrmSettings
    Inherits Mobile_Verification.MForm

    ''' <summary>
    ''' Values match both the combo box indexes and the numbers stored under "TType", so the index
    ''' is compared to and assigned from Base.TranType directly.
    ''' </summary>
    Public Enum TranType
        ActiveSync = 0
        Ftp = 1
        S3 = 2
    End Enum
    ''' <summary>
    ''' Leaving does not save, so edits made since the last Save are dropped.
    ''' </summary>
    Private Sub BtClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtClose.Click
        Me.Close(FormsType.Main, Nothing)
    End Sub


    ''' <summary>
    ''' Each value is compared first, so SaveSetting runs only for fields whose control differs from
    ''' the shared variable.
    ''' </summary>
    Private Sub BtSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtSave.Click

        'save to local vars and then to the stored settings
        If WKeys <> ChScanKeys.Checked Then
            WKeys = ChScanKeys.Checked
            SaveSetting("WKeys", ChScanKeys.Checked)
        End If
        If ChPass.Checked <> FTPIsP Then
            FTPIsP = ChPass.Checked
            SaveSetting("FTPIsP", ChPass.Checked)
        End If
        If TxtHost.Text <> FTPHost Then
            FTPHost = TxtHost.Text
            SaveSetting("HostURL", TxtHost.Text)
        End If
        If TxtUr.Text <> FTPUser Then
            FTPUser = TxtUr.Text
            SaveSetting("FTPUser", TxtUr.Text)
        End If
        If TxtPW.Text <> FTPPass Then
            FTPPass = TxtPW.Text
            SaveSetting("FTPPass", TxtPW.Text)
        End If
        If NUDPort.Value <> FTPPort Then
            FTPPort = NUDPort.Value
            SaveSetting("FTPPort", NUDPort.Value)
        End If
        ' Any index other than Ftp or S3, including -1 when nothing is selected, is saved as
        ' ActiveSync (0).
        If CmbTranType.SelectedIndex <> Base.TranType Then
            Select Case CmbTranType.SelectedIndex
                Case TranType.Ftp
                    Base.TranType = 1
                    SaveSetting("TType", 1)
                Case TranType.S3
                    Base.TranType = 2
                    SaveSetting("TType", 2)
                Case Else
                    Base.TranType = 0
                    SaveSetting("TType", 0)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' After deleting the log, the button is disabled and focus moves to Close, which keeps focus
    ''' off a disabled control.
    ''' </summary>
    Private Sub BtClearLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtClearLog.Click
        If IO.File.Exists(This.AppPath & "\DebugLog.txt") Then
            IO.File.Delete(This.AppPath & "\DebugLog.txt")
        End If
        BtClose.Focus()
        BtClearLog.Enabled = False
    End Sub

    ''' <summary>
    ''' The combo index is set after the text fields, and that raises SelectedIndexChanged, which
    ''' shows the matching panel.
    ''' </summary>
    Public Overrides Sub Init(ByVal param As Object)
        MyBase.Init(param)
        ChScanKeys.Checked = WKeys
        ChPass.Checked = FTPIsP
        TxtHost.Text = FTPHost
        TxtUr.Text = FTPUser
        TxtPW.Text = FTPPass
        NUDPort.Value = FTPPort
        CmbTranType.SelectedIndex = Base.TranType
        ' Clear Log can only be used when a log file exists.
        BtClearLog.Enabled = IO.File.Exists(This.AppPath & "\DebugLog.txt")
        ' The handler is attached only on scanner hardware, and CleanUp checks the same condition
        ' before detaching it.
        If Scanner.IsScanner Then
            AddHandler Scanner.Scan, AddressOf Scanner_Scan
            Scanner.Enabled(Me) = True
        End If
    End Sub

    Protected Overrides Sub CleanUp()
        MyBase.CleanUp()
        If Scanner.IsScanner Then
            Scanner.Enabled(Me) = False
            RemoveHandler Scanner.Scan, AddressOf Scanner_Scan
        End If
    End Sub

    ''' <summary>
    ''' The first two characters choose the field and the rest is the value. For example, "0421"
    ''' sets the port to 21 and "01ftp.host" sets the host text. Unknown prefixes are ignored.
    ''' </summary>
    Private Sub Scanner_Scan(ByVal source As Object, ByVal e As ScannerBase.IScanner.ScanEventArgs)

        ' The length must be more than 2, so a scan made of only a prefix, with no value, does
        ' nothing.
        If Not e.Scan Is Nothing AndAlso e.Scan.Length > 2 Then
            Select Case e.Scan.Substring(0, 2)
                Case "00"
                    SetType(e.Scan.Substring(2))
                    Exit Sub
                Case "01"
                    SetUrl(e.Scan.Substring(2))
                    Exit Sub
                Case "02"
                    SetUser(e.Scan.Substring(2))
                    Exit Sub
                Case "03"
                    SetPassword(e.Scan.Substring(2))
                    Exit Sub
                Case "04"
                    SetPort(e.Scan.Substring(2))
                    Exit Sub
                Case "05"
                    SetIsPass(e.Scan.Substring(2))
                    Exit Sub
                Case "06"
                    SetIsKey(e.Scan.Substring(2))
                    Exit Sub
            End Select
        End If

    End Sub
    ''' <summary>
    ''' Enum.Parse ignores case and accepts a name ("s3") or digits ("2"). The range check drops
    ''' numbers that parse but are not members, such as "7", and parse errors are ignored.
    ''' </summary>
    Private Sub SetType(ByVal s As String)
        Try
            Dim i As TranType = [Enum].Parse(GetType(TranType), s, True)
            If i >= TranType.ActiveSync AndAlso i <= TranType.S3 Then
                CmbTranType.SelectedIndex = CInt(i)
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private m_ftpv As Boolean = False
    ''' <summary>
    ''' The setter only acts on a change, so ResizeViewPort runs once for each real visibility
    ''' change.
    ''' </summary>
    Private Property FtpVisible() As Boolean
        Get
            Return m_ftpv
        End Get
        Set(ByVal Value As Boolean)
            If m_ftpv <> Value Then
                m_ftpv = Value
                PnFTP.Visible = Value
                ResizeViewPort()
            End If
        End Set
    End Property
    Private m_s3v As Boolean = False
    Private Property S3Visible() As Boolean
        Get
            Return m_s3v
        End Get
        Set(ByVal Value As Boolean)
            If m_s3v <> Value Then
                m_s3v = Value
                PnS3.Visible = Value
                ResizeViewPort()
            End If
        End Set
    End Property
    ''' <summary>
    ''' The scroll panel's height is the sum of the fixed controls plus each visible transfer panel.
    ''' With both panels hidden, only the fixed rows count.
    ''' </summary>
    Private Sub ResizeViewPort()
        Dim h As Integer = CmbTranType.Height + Label1.Height + ChScanKeys.Height + BtClearLog.Height
        If FtpVisible Then h += PnFTP.Height
        If S3Visible Then h += PnS3.Height
        Panel2.Height = h
    End Sub

    Private Sub SetUrl(ByVal s As String)
        TxtHost.Text = s
    End Sub
    ''' <summary>
    ''' Both boxes are set here, and the TextChanged handlers would mirror them anyway, so the
    ''' result does not depend on which panel is showing.
    ''' </summary>
    Private Sub SetUser(ByVal s As String)
        TxtUr.Text = s
        TxtS3User.Text = s
    End Sub
    Private Sub SetPassword(ByVal s As String)
        TxtPW.Text = s
        TxtS3Pass.Text = s
    End Sub
    ''' <summary>
    ''' Text that is not a number, or a value the control refuses, raises an exception that is
    ''' ignored, so the port is left unchanged.
    ''' </summary>
    Private Sub SetPort(ByVal s As String)
        Try
            NUDPort.Value = CInt(s)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' CBool accepts "True"/"False" in any case and numeric text, so "1" checks the box and "0"
    ''' clears it.
    ''' </summary>
    Private Sub SetIsPass(ByVal s As String)
        Try
            ChPass.Checked = CBool(s)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub SetIsKey(ByVal s As String)
        Try
            ChScanKeys.Checked = CBool(s)
        Catch ex As Exception
        End Try
    End Sub


    Private m_sb As Boolean = False
    ''' <summary>
    ''' While the bar is shown, the button panel is hidden and the wait cursor is set, so the
    ''' buttons cannot be pressed again during a test.
    ''' </summary>
    Private Property ShowBar() As Boolean
        Get
            Return m_sb
        End Get
        Set(ByVal Value As Boolean)
            If m_sb <> Value Then
                m_sb = Value
                PnButtons.Visible = Not Value
                PnBar.Visible = Value
                If m_sb Then
                    Cursor.Current = Cursors.WaitCursor
                Else
                    Cursor.Current = Cursors.Default
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The test uses the values now on screen, not the saved ones, so it can be run before saving.
    ''' </summary>
    Private Sub BtTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtTest.Click

        If BtTest.Enabled = False Then Exit Sub
        PB.Maximum = 10
        PB.Value = 0
        ShowBar = True
        
        Dim fp As New Ftp
        PB.Value = 1
        Try
            ' A failed Open shows its message and then falls through to the isOpen check, which
            ' reports "Ftp Open Failed".
            fp.Open(TxtHost.Text.Trim, NUDPort.Value, TxtUr.Text, TxtPW.Text, ChPass.Checked)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        If fp.isOpen Then
            PB.Value = 3
            ' The device's serial number becomes a folder under the server's starting directory.
            Dim SN As String = Ftp.PathCombine(fp.CWD, Scanner.SerialNumber)
            PB.Value = 4
            ' If MkDir or the directory change throws, CWD does not become SN, so the check below
            ' skips the version upload and the success status.
            Try
                fp.MkDir(SN)
                PB.Value = 5
                fp.CWD = SN
            Catch ex As Exception
                LblStatus.Text = "Device Directory Not Found"
            End Try
            PB.Value = 6
            Try
                ' CWD equals SN only when both MkDir and the directory change succeeded.
                If fp.CWD = SN Then
                    'we have the serial number dir set - if it was correct
                    'make the IC dir and copy in the version file for testing
                    'and setup later
                    PB.Value = 7
                    ' The This.FTPDir subfolder is created inside the serial-number folder, and
                    ' VersionFile is uploaded as ASCII to Version.txt there.
                    SN = Ftp.PathCombine(SN, This.FTPDir)
                    fp.MkDir(SN)
                    PB.Value = 8
                    fp.PutFile(VersionFile, Ftp.PathCombine(SN, "Version.txt"), Ftp.FtpTranferTypes.ASCII)
                    LblStatus.Text = "Ftp Connected Sucessfully"
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
                LblStatus.Text = "Inventory Count Directory Not Found"
            End Try
            PB.Value = 9
            fp.Close()
            PB.Value = 10
        Else
            LblStatus.Text = "Ftp Open Failed"
        End If
        PB.Value = PB.Maximum
        ' Dispose errors are ignored so that ShowBar is always reset and the buttons come back.
        Try : fp.Dispose() : Catch ex As Exception : End Try
        ShowBar = False
    End Sub

    ''' <summary>
    ''' Only the chosen transfer type's panel is shown and enabled. ActiveSync, or no selection,
    ''' hides both panels.
    ''' </summary>
    Private Sub CmbTranType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbTranType.SelectedIndexChanged
        Select Case CmbTranType.SelectedIndex
            Case TranType.Ftp
                FtpVisible = True
                S3Visible = False
                'enableftp
                PnFTP.Enabled = True
                PnS3.Enabled = False
            Case TranType.S3
                FtpVisible = False
                S3Visible = True
                PnFTP.Enabled = False
                PnS3.Enabled = True
            Case Else
                FtpVisible = False
                S3Visible = False
                PnFTP.Enabled = False
                PnS3.Enabled = False
        End Select
    End Sub

    ''' <summary>
    ''' These Move handlers send any arrow-key movement between fixed pairs of controls, which gives
    ''' a small focus loop on the device's keypad.
    ''' </summary>
    Private Sub BtClearLog_Move(ByVal sender As System.Object) Handles BtClearLog.MoveDown, BtClearLog.MoveUp, BtClearLog.MoveLeft, BtClearLog.MoveRight
        ChScanKeys.Focus()
    End Sub

    ''' <summary>
    ''' When Clear Log is disabled, focus stays on the checkbox, and Focus is not called again if it
    ''' already has focus.
    ''' </summary>
    Private Sub ChScanKeys_Move(ByVal sender As System.Object) Handles ChScanKeys.MoveDown, ChScanKeys.MoveUp, ChScanKeys.MoveLeft, ChScanKeys.MoveRight
        If BtClearLog.Enabled Then
            BtClearLog.Focus()
        Else
            If Not ChScanKeys.Focused Then
                ChScanKeys.Focus()
            End If
        End If
    End Sub

    Private Sub BtSave_MoveDown(ByVal sender As System.Object) Handles BtSave.MoveDown, BtSave.MoveUp, BtSave.MoveLeft, BtSave.MoveRight
        BtClose.Focus()
    End Sub

    Private Sub BtClose_MoveDown(ByVal sender As System.Object) Handles BtClose.MoveDown, BtClose.MoveUp, BtClose.MoveLeft, BtClose.MoveRight
        BtSave.Focus()
    End Sub

    ''' <summary>
    ''' A hot key is handled the same way as Tab.
    ''' </summary>
    Private Sub FrmSettings_HotKeyPressed(ByVal key As Integer) Handles Me.HotKeyPressed
        FrmSettings_TabPress()
    End Sub
    ''' <summary>
    ''' Tab switches between the bottom buttons and the top of the form.
    ''' </summary>
    Private Sub FrmSettings_TabPress() Handles Me.TabPress
        If BtSave.Focused OrElse BtClose.Focused Then
            ChScanKeys.Focus()
        Else
            BtClose.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Declared WithEvents so that its GetFileStream and PromptUserPwd events reach the handlers
    ''' below.
    ''' </summary>
    Private WithEvents m_cred As S3.Credentials
    Private WithEvents m_sstream As StringStream
    ''' <summary>
    ''' When true, the next credential read gets an empty stream instead of the stored S3Cred
    ''' string.
    ''' </summary>
    Private cleanload As Boolean
    Private Sub BtTestS3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtTestS3.Click

        cleanload = False
        m_cred = New S3.Credentials
        Dim res As S3.Credentials.Credentials_Loaded = S3.Credentials.Credentials_Loaded.No_Credientials_Found
        ' Only "Loaded" can leave the loop through Exit Do and reach WriteVersion. Every failure
        ' result sets the status and returns. A load whose user matches and whose IsPWD returns
        ' False sets cleanload and runs TryLoad again against an empty stream.
        Do
            res = m_cred.TryLoad
            Select Case res
                Case S3.Credentials.Credentials_Loaded.Loaded
                    If m_cred.User = TxtS3User.Text AndAlso Not m_cred.IsPWD(TxtS3Pass.Text) Then
                        cleanload = True
                    Else
                        Exit Do
                    End If
                ' An empty credential store also ends the loop and goes on to WriteVersion.
                Case S3.Credentials.Credentials_Loaded.Loaded_Nothing
                    'empty file
                    Exit Do
                Case S3.Credentials.Credentials_Loaded.User_Not_Found
                    'prompt user to re-enter on webinterface
                    Lbls3status.Text = "Account Not Found"
                    Exit Sub
                Case S3.Credentials.Credentials_Loaded.Pwd_Invalid
                    'prompt user to re-enter password from webinterface
                    Lbls3status.Text = "Password Invalid"
                    Exit Sub
                Case S3.Credentials.Credentials_Loaded.Web_Fail
                    'inform user this device can not talk to aws
                    Lbls3status.Text = "Network Connection Not Found"
                    Exit Sub
                Case S3.Credentials.Credentials_Loaded.Time_Fail
                    Lbls3status.Text = "The System Clock Appears Off"
                    Exit Sub
                Case Else
                    'should not happen
                    Lbls3status.Text = "Unknown Error"
                    Exit Sub
            End Select
        Loop

        WriteVersion()

    End Sub

    ''' <summary>
    ''' Builds an S3Service from the keys that m_cred has loaded, so it must run only after a
    ''' successful TryLoad.
    ''' </summary>
    Private Sub WriteVersion()
        Dim s3svc As New S3.S3Service
        s3svc.AccessKeyID = m_cred.AccessKeyID
        s3svc.SecretAccessKey = m_cred.SecretAccessKey
        Try
            ' The object key is user/serial/version.txt in This.S3Bucket, and its content is
            ' This.Version.
            s3svc.AddObjectString(This.Version, This.S3Bucket, Ftp.PathCombine(m_cred.User, Ftp.PathCombine(Scanner.SerialNumber, "version.txt")))
            Lbls3status.Text = "S3 Connection Successful"
        Catch ex As Exception
            Try
                ' A clock check is run on the exception. Errors from that check are ignored so the
                ' original failure is still logged and reported.
                If S3.TimeDifference.IsLarge(S3.TimeDifference.GetTimeDifference(ex)) Then
                    MsgBox("The System Clock Appears Off")
                End If
            Catch ex2 As Exception
            End Try
            WriteLog(ex)
            Lbls3status.Text = "S3 Failed to Write"
        End Try

    End Sub

    ''' <summary>
    ''' Each mirror handler sets the other box only when the texts differ. This stops the two
    ''' TextChanged handlers from calling each other again and again.
    ''' </summary>
    Private Sub TxtS3User_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtS3User.TextChanged
        If TxtS3User.Text <> TxtUr.Text Then
            TxtUr.Text = TxtS3User.Text
        End If
    End Sub

    Private Sub TxtS3Pass_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtS3Pass.TextChanged
        If TxtS3Pass.Text <> TxtPW.Text Then
            TxtPW.Text = TxtS3Pass.Text
        End If
    End Sub

    Private Sub TxtUr_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtUr.TextChanged
        If TxtS3User.Text <> TxtUr.Text Then
            TxtS3User.Text = TxtUr.Text
        End If
    End Sub

    Private Sub TxtPW_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtPW.TextChanged
        If TxtS3Pass.Text <> TxtPW.Text Then
            TxtS3Pass.Text = TxtPW.Text
        End If
    End Sub

    ''' <summary>
    ''' Credentials are never read from a real file. Reads come from the S3Cred string, or from an
    ''' empty string during a clean reload, and writes go to a new StringStream kept in m_sstream.
    ''' </summary>
    Private Sub m_cred_GetFileStream(ByVal sender As Object, ByVal e As S3.GetFileStreamEventArgs) Handles m_cred.GetFileStream
        If e.IsRead Then
            If cleanload Then
                e.FileStream = New StringStream(String.Empty)
            Else
                e.FileStream = New StringStream(S3Cred)
            End If
        Else
            ' Keeping the stream in a WithEvents field lets its Save event persist what the
            ' credential object writes.
            m_sstream = New StringStream
            e.FileStream = m_sstream
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Answers the credential prompt with the S3 boxes' current text and asks for the result to be
    ''' stored, which leads to a write stream and then to m_sstream_Save.
    ''' </summary>
    Private Sub m_cred_PromptUserPwd(ByVal sender As Object, ByVal e As S3.PromptUserPwdEventArgs) Handles m_cred.PromptUserPwd
        e.User = TxtS3User.Text
        e.Pwd = TxtS3Pass.Text
        e.Handled = True
        e.Store = True
    End Sub

    ''' <summary>
    ''' Updates the in-memory S3Cred and the stored setting together, so a later read in this
    ''' session sees the new credentials.
    ''' </summary>
    Private Sub m_sstream_Save(ByVal s As String) Handles m_sstream.Save
        S3Cred = s
        SaveSetting("S3Cred", s)
    End Sub

End Class
