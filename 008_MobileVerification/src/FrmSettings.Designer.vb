<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSettings
    Inherits Mobile_Verification.MForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ChScanKeys = New SelectCheckBox
        Me.BtClearLog = New SelectButton
        Me.BtClose = New SelectButton
        Me.BtSave = New SelectButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.PnS3 = New System.Windows.Forms.Panel
        Me.BtTestS3 = New SelectButton
        Me.Lbls3status = New System.Windows.Forms.Label
        Me.TxtS3Pass = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.TxtS3User = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.PnFTP = New System.Windows.Forms.Panel
        Me.LblStatus = New System.Windows.Forms.Label
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.BtTest = New SelectButton
        Me.Label6 = New System.Windows.Forms.Label
        Me.NUDPort = New System.Windows.Forms.NumericUpDown
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.Label5 = New System.Windows.Forms.Label
        Me.ChPass = New System.Windows.Forms.CheckBox
        Me.TxtPW = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.TxtUr = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.TxtHost = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.CmbTranType = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.PnButtons = New System.Windows.Forms.Panel
        Me.PnBar = New System.Windows.Forms.Panel
        Me.PB = New System.Windows.Forms.ProgressBar
        Me.Pan.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.PnS3.SuspendLayout()
        Me.PnFTP.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.PnButtons.SuspendLayout()
        Me.PnBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'Pan
        '
        Me.Pan.Controls.Add(Me.Panel1)
        Me.Pan.Controls.Add(Me.PnBar)
        Me.Pan.Controls.Add(Me.PnButtons)
        Me.Pan.Size = New System.Drawing.Size(240, 191)
        '
        'ChScanKeys
        '
        Me.ChScanKeys.Dock = System.Windows.Forms.DockStyle.Top
        Me.ChScanKeys.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.ChScanKeys.Location = New System.Drawing.Point(0, 29)
        Me.ChScanKeys.Name = "ChScanKeys"
        Me.ChScanKeys.Size = New System.Drawing.Size(227, 20)
        Me.ChScanKeys.TabIndex = 0
        Me.ChScanKeys.Text = "Show Keys On Scan Screen"
        '
        'BtClearLog
        '
        Me.BtClearLog.BackColor = System.Drawing.SystemColors.Control
        Me.BtClearLog.Dock = System.Windows.Forms.DockStyle.Top
        Me.BtClearLog.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.BtClearLog.Location = New System.Drawing.Point(0, 0)
        Me.BtClearLog.Name = "BtClearLog"
        Me.BtClearLog.Size = New System.Drawing.Size(227, 29)
        Me.BtClearLog.TabIndex = 1
        Me.BtClearLog.Text = "Clear Debug Log"
        '
        'BtClose
        '
        Me.BtClose.BackColor = System.Drawing.SystemColors.Control
        Me.BtClose.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtClose.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.BtClose.Location = New System.Drawing.Point(122, 0)
        Me.BtClose.Name = "BtClose"
        Me.BtClose.Size = New System.Drawing.Size(118, 29)
        Me.BtClose.TabIndex = 2
        Me.BtClose.Text = "Close"
        '
        'BtSave
        '
        Me.BtSave.BackColor = System.Drawing.SystemColors.Control
        Me.BtSave.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtSave.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.BtSave.Location = New System.Drawing.Point(0, 0)
        Me.BtSave.Name = "BtSave"
        Me.BtSave.Size = New System.Drawing.Size(118, 29)
        Me.BtSave.TabIndex = 3
        Me.BtSave.Text = "Save"
        '
        'Panel1
        '
        Me.Panel1.AutoScroll = True
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(240, 133)
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.PnS3)
        Me.Panel2.Controls.Add(Me.PnFTP)
        Me.Panel2.Controls.Add(Me.CmbTranType)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.ChScanKeys)
        Me.Panel2.Controls.Add(Me.BtClearLog)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(227, 393)
        '
        'PnS3
        '
        Me.PnS3.Controls.Add(Me.BtTestS3)
        Me.PnS3.Controls.Add(Me.Lbls3status)
        Me.PnS3.Controls.Add(Me.TxtS3Pass)
        Me.PnS3.Controls.Add(Me.Label10)
        Me.PnS3.Controls.Add(Me.TxtS3User)
        Me.PnS3.Controls.Add(Me.Label11)
        Me.PnS3.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnS3.Location = New System.Drawing.Point(0, 268)
        Me.PnS3.Name = "PnS3"
        Me.PnS3.Size = New System.Drawing.Size(227, 125)
        Me.PnS3.Visible = False
        '
        'BtTestS3
        '
        Me.BtTestS3.BackColor = System.Drawing.SystemColors.Control
        Me.BtTestS3.Dock = System.Windows.Forms.DockStyle.Top
        Me.BtTestS3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BtTestS3.Location = New System.Drawing.Point(0, 96)
        Me.BtTestS3.Name = "BtTestS3"
        Me.BtTestS3.Size = New System.Drawing.Size(227, 28)
        Me.BtTestS3.TabIndex = 4
        Me.BtTestS3.Text = "Test"
        '
        'Lbls3status
        '
        Me.Lbls3status.Dock = System.Windows.Forms.DockStyle.Top
        Me.Lbls3status.Location = New System.Drawing.Point(0, 78)
        Me.Lbls3status.Name = "Lbls3status"
        Me.Lbls3status.Size = New System.Drawing.Size(227, 18)
        Me.Lbls3status.Text = "Connection Untested"
        Me.Lbls3status.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TxtS3Pass
        '
        Me.TxtS3Pass.Dock = System.Windows.Forms.DockStyle.Top
        Me.TxtS3Pass.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.TxtS3Pass.Location = New System.Drawing.Point(0, 57)
        Me.TxtS3Pass.MaxLength = 50
        Me.TxtS3Pass.Name = "TxtS3Pass"
        Me.TxtS3Pass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtS3Pass.Size = New System.Drawing.Size(227, 21)
        Me.TxtS3Pass.TabIndex = 8
        '
        'Label10
        '
        Me.Label10.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label10.Location = New System.Drawing.Point(0, 39)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(227, 18)
        Me.Label10.Text = "Password:"
        '
        'TxtS3User
        '
        Me.TxtS3User.Dock = System.Windows.Forms.DockStyle.Top
        Me.TxtS3User.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.TxtS3User.Location = New System.Drawing.Point(0, 18)
        Me.TxtS3User.MaxLength = 50
        Me.TxtS3User.Name = "TxtS3User"
        Me.TxtS3User.Size = New System.Drawing.Size(227, 21)
        Me.TxtS3User.TabIndex = 5
        '
        'Label11
        '
        Me.Label11.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label11.Location = New System.Drawing.Point(0, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(227, 18)
        Me.Label11.Text = "Account:"
        '
        'PnFTP
        '
        Me.PnFTP.Controls.Add(Me.LblStatus)
        Me.PnFTP.Controls.Add(Me.Panel4)
        Me.PnFTP.Controls.Add(Me.ChPass)
        Me.PnFTP.Controls.Add(Me.TxtPW)
        Me.PnFTP.Controls.Add(Me.Label4)
        Me.PnFTP.Controls.Add(Me.TxtUr)
        Me.PnFTP.Controls.Add(Me.Label3)
        Me.PnFTP.Controls.Add(Me.TxtHost)
        Me.PnFTP.Controls.Add(Me.Label2)
        Me.PnFTP.Dock = System.Windows.Forms.DockStyle.Top
        Me.PnFTP.Location = New System.Drawing.Point(0, 90)
        Me.PnFTP.Name = "PnFTP"
        Me.PnFTP.Size = New System.Drawing.Size(227, 178)
        Me.PnFTP.Visible = False
        '
        'LblStatus
        '
        Me.LblStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblStatus.Location = New System.Drawing.Point(0, 160)
        Me.LblStatus.Name = "LblStatus"
        Me.LblStatus.Size = New System.Drawing.Size(227, 18)
        Me.LblStatus.Text = "Connection Untested"
        Me.LblStatus.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.BtTest)
        Me.Panel4.Controls.Add(Me.Label6)
        Me.Panel4.Controls.Add(Me.NUDPort)
        Me.Panel4.Controls.Add(Me.Panel5)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(0, 137)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(227, 23)
        '
        'BtTest
        '
        Me.BtTest.BackColor = System.Drawing.SystemColors.Control
        Me.BtTest.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtTest.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BtTest.Location = New System.Drawing.Point(134, 0)
        Me.BtTest.Name = "BtTest"
        Me.BtTest.Size = New System.Drawing.Size(93, 23)
        Me.BtTest.TabIndex = 4
        Me.BtTest.Text = "Test"
        '
        'Label6
        '
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label6.Location = New System.Drawing.Point(130, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(4, 23)
        '
        'NUDPort
        '
        Me.NUDPort.Dock = System.Windows.Forms.DockStyle.Left
        Me.NUDPort.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.NUDPort.Location = New System.Drawing.Point(69, 0)
        Me.NUDPort.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.NUDPort.Name = "NUDPort"
        Me.NUDPort.Size = New System.Drawing.Size(61, 22)
        Me.NUDPort.TabIndex = 1
        Me.NUDPort.Value = New Decimal(New Integer() {21, 0, 0, 0})
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Label5)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel5.Location = New System.Drawing.Point(0, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(69, 23)
        '
        'Label5
        '
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label5.Location = New System.Drawing.Point(0, 3)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(69, 20)
        Me.Label5.Text = "FTP Port:"
        '
        'ChPass
        '
        Me.ChPass.Dock = System.Windows.Forms.DockStyle.Top
        Me.ChPass.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.ChPass.Location = New System.Drawing.Point(0, 117)
        Me.ChPass.Name = "ChPass"
        Me.ChPass.Size = New System.Drawing.Size(227, 20)
        Me.ChPass.TabIndex = 9
        Me.ChPass.Text = "Use Passive Connection"
        '
        'TxtPW
        '
        Me.TxtPW.Dock = System.Windows.Forms.DockStyle.Top
        Me.TxtPW.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.TxtPW.Location = New System.Drawing.Point(0, 96)
        Me.TxtPW.MaxLength = 50
        Me.TxtPW.Name = "TxtPW"
        Me.TxtPW.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtPW.Size = New System.Drawing.Size(227, 21)
        Me.TxtPW.TabIndex = 8
        '
        'Label4
        '
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label4.Location = New System.Drawing.Point(0, 78)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(227, 18)
        Me.Label4.Text = "Password:"
        '
        'TxtUr
        '
        Me.TxtUr.Dock = System.Windows.Forms.DockStyle.Top
        Me.TxtUr.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.TxtUr.Location = New System.Drawing.Point(0, 57)
        Me.TxtUr.MaxLength = 50
        Me.TxtUr.Name = "TxtUr"
        Me.TxtUr.Size = New System.Drawing.Size(227, 21)
        Me.TxtUr.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(0, 39)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(227, 18)
        Me.Label3.Text = "Username:"
        '
        'TxtHost
        '
        Me.TxtHost.Dock = System.Windows.Forms.DockStyle.Top
        Me.TxtHost.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.TxtHost.Location = New System.Drawing.Point(0, 18)
        Me.TxtHost.MaxLength = 1024
        Me.TxtHost.Name = "TxtHost"
        Me.TxtHost.Size = New System.Drawing.Size(227, 21)
        Me.TxtHost.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(227, 18)
        Me.Label2.Text = "Host IP/URL:"
        '
        'CmbTranType
        '
        Me.CmbTranType.Dock = System.Windows.Forms.DockStyle.Top
        Me.CmbTranType.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.CmbTranType.Items.Add("Active Sync / Mobile Device Center")
        Me.CmbTranType.Items.Add("FTP on Open Internet Connection")
        Me.CmbTranType.Items.Add("AWS S3 on Open Internet Connection ")
        Me.CmbTranType.Location = New System.Drawing.Point(0, 68)
        Me.CmbTranType.Name = "CmbTranType"
        Me.CmbTranType.Size = New System.Drawing.Size(227, 22)
        Me.CmbTranType.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(0, 49)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(227, 19)
        Me.Label1.Text = "Transfer Connection Type"
        '
        'PnButtons
        '
        Me.PnButtons.Controls.Add(Me.BtSave)
        Me.PnButtons.Controls.Add(Me.BtClose)
        Me.PnButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PnButtons.Location = New System.Drawing.Point(0, 162)
        Me.PnButtons.Name = "PnButtons"
        Me.PnButtons.Size = New System.Drawing.Size(240, 29)
        '
        'PnBar
        '
        Me.PnBar.Controls.Add(Me.PB)
        Me.PnBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PnBar.Location = New System.Drawing.Point(0, 133)
        Me.PnBar.Name = "PnBar"
        Me.PnBar.Size = New System.Drawing.Size(240, 29)
        Me.PnBar.Visible = False
        '
        'PB
        '
        Me.PB.Dock = System.Windows.Forms.DockStyle.Top
        Me.PB.Location = New System.Drawing.Point(0, 0)
        Me.PB.Name = "PB"
        Me.PB.Size = New System.Drawing.Size(240, 20)
        '
        'FrmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 294)
        Me.FocusControl = Me.BtClose
        Me.Name = "FrmSettings"
        Me.Text = "Settings"
        Me.Pan.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.PnS3.ResumeLayout(False)
        Me.PnFTP.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.PnButtons.ResumeLayout(False)
        Me.PnBar.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ChScanKeys As SelectCheckBox
    Friend WithEvents BtClearLog As SelectButton
    Friend WithEvents BtSave As SelectButton
    Friend WithEvents BtClose As SelectButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PnButtons As System.Windows.Forms.Panel
    Friend WithEvents PnFTP As System.Windows.Forms.Panel
    Friend WithEvents LblStatus As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents NUDPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ChPass As System.Windows.Forms.CheckBox
    Friend WithEvents TxtPW As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtUr As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TxtHost As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CmbTranType As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PnBar As System.Windows.Forms.Panel
    Friend WithEvents PB As System.Windows.Forms.ProgressBar
    Friend WithEvents BtTest As SelectButton
    Friend WithEvents PnS3 As System.Windows.Forms.Panel
    Friend WithEvents BtTestS3 As SelectButton
    Friend WithEvents Lbls3status As System.Windows.Forms.Label
    Friend WithEvents TxtS3Pass As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TxtS3User As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label

End Class
