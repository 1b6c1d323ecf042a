<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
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
        Me.components = New System.ComponentModel.Container
        Me.CmbTxn = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.LblCustomer = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.LblDate = New System.Windows.Forms.Label
        Me.LblStatus = New System.Windows.Forms.Label
        Me.PanBt = New System.Windows.Forms.Panel
        Me.BtSend = New Mobile_Verification.SelectButton
        Me.BtScan = New Mobile_Verification.SelectButton
        Me.BtExit = New Mobile_Verification.SelectButton
        Me.BtGet = New Mobile_Verification.SelectButton
        Me.MuSettings = New System.Windows.Forms.MenuItem
        Me.BS = New System.Windows.Forms.BindingSource(Me.components)
        Me.Label5 = New System.Windows.Forms.Label
        Me.PBPower = New System.Windows.Forms.ProgressBar
        Me.Timer = New System.Windows.Forms.Timer
        Me.PanSite = New System.Windows.Forms.Panel
        Me.CmbSites = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.BSSites = New System.Windows.Forms.BindingSource(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.MuView = New System.Windows.Forms.MenuItem
        Me.MuOffice = New System.Windows.Forms.MenuItem
        Me.Pan.SuspendLayout()
        Me.PanBt.SuspendLayout()
        CType(Me.BS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanSite.SuspendLayout()
        CType(Me.BSSites, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.SuspendLayout()
        '
        'Pan
        '
        Me.Pan.Controls.Add(Me.PanBt)
        Me.Pan.Controls.Add(Me.Panel5)
        Me.Pan.Controls.Add(Me.PanSite)
        Me.Pan.Controls.Add(Me.Panel4)
        Me.Pan.Controls.Add(Me.Panel3)
        Me.Pan.Controls.Add(Me.Panel2)
        Me.Pan.Controls.Add(Me.Panel1)
        Me.Pan.Size = New System.Drawing.Size(240, 191)
        '
        'Mu
        '
        Me.Mu.MenuItems.Add(Me.MuSettings)
        Me.Mu.MenuItems.Add(Me.MuView)
        Me.Mu.MenuItems.Add(Me.MuOffice)
        '
        'CmbTxn
        '
        Me.CmbTxn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CmbTxn.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.CmbTxn.Location = New System.Drawing.Point(74, 0)
        Me.CmbTxn.Name = "CmbTxn"
        Me.CmbTxn.Size = New System.Drawing.Size(166, 24)
        Me.CmbTxn.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 24)
        Me.Label1.Text = "Invoice:"
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 16)
        Me.Label2.Text = "Customer:"
        '
        'LblCustomer
        '
        Me.LblCustomer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblCustomer.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblCustomer.Location = New System.Drawing.Point(74, 0)
        Me.LblCustomer.Name = "LblCustomer"
        Me.LblCustomer.Size = New System.Drawing.Size(166, 16)
        '
        'Label3
        '
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(74, 16)
        Me.Label3.Text = "Date:"
        '
        'Label4
        '
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label4.Location = New System.Drawing.Point(0, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(74, 16)
        Me.Label4.Text = "Status:"
        '
        'LblDate
        '
        Me.LblDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblDate.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblDate.Location = New System.Drawing.Point(74, 0)
        Me.LblDate.Name = "LblDate"
        Me.LblDate.Size = New System.Drawing.Size(166, 16)
        '
        'LblStatus
        '
        Me.LblStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblStatus.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblStatus.Location = New System.Drawing.Point(74, 0)
        Me.LblStatus.Name = "LblStatus"
        Me.LblStatus.Size = New System.Drawing.Size(166, 16)
        '
        'PanBt
        '
        Me.PanBt.Controls.Add(Me.BtSend)
        Me.PanBt.Controls.Add(Me.BtScan)
        Me.PanBt.Controls.Add(Me.BtExit)
        Me.PanBt.Controls.Add(Me.BtGet)
        Me.PanBt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanBt.Location = New System.Drawing.Point(0, 94)
        Me.PanBt.Name = "PanBt"
        Me.PanBt.Size = New System.Drawing.Size(240, 81)
        '
        'BtSend
        '
        Me.BtSend.BackColor = System.Drawing.SystemColors.Control
        Me.BtSend.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.BtSend.Location = New System.Drawing.Point(3, 45)
        Me.BtSend.Name = "BtSend"
        Me.BtSend.Size = New System.Drawing.Size(234, 27)
        Me.BtSend.TabIndex = 3
        Me.BtSend.Text = "Send Invoices"
        '
        'BtScan
        '
        Me.BtScan.BackColor = System.Drawing.SystemColors.Control
        Me.BtScan.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.BtScan.Location = New System.Drawing.Point(3, 22)
        Me.BtScan.Name = "BtScan"
        Me.BtScan.Size = New System.Drawing.Size(234, 27)
        Me.BtScan.TabIndex = 2
        Me.BtScan.Text = "Scan"
        '
        'BtExit
        '
        Me.BtExit.BackColor = System.Drawing.SystemColors.Control
        Me.BtExit.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.BtExit.Location = New System.Drawing.Point(3, 71)
        Me.BtExit.Name = "BtExit"
        Me.BtExit.Size = New System.Drawing.Size(234, 27)
        Me.BtExit.TabIndex = 1
        Me.BtExit.Text = "Exit"
        '
        'BtGet
        '
        Me.BtGet.BackColor = System.Drawing.SystemColors.Control
        Me.BtGet.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.BtGet.Location = New System.Drawing.Point(3, 0)
        Me.BtGet.Name = "BtGet"
        Me.BtGet.Size = New System.Drawing.Size(234, 27)
        Me.BtGet.TabIndex = 0
        Me.BtGet.Text = "Get Invoices"
        '
        'MuSettings
        '
        Me.MuSettings.Text = "Settings"
        '
        'Label5
        '
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Label5.Location = New System.Drawing.Point(0, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(109, 16)
        Me.Label5.Text = "Battery Power:"
        '
        'PBPower
        '
        Me.PBPower.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PBPower.Location = New System.Drawing.Point(109, 0)
        Me.PBPower.Name = "PBPower"
        Me.PBPower.Size = New System.Drawing.Size(131, 16)
        '
        'Timer
        '
        '
        'PanSite
        '
        Me.PanSite.Controls.Add(Me.CmbSites)
        Me.PanSite.Controls.Add(Me.Label6)
        Me.PanSite.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanSite.Location = New System.Drawing.Point(0, 72)
        Me.PanSite.Name = "PanSite"
        Me.PanSite.Size = New System.Drawing.Size(240, 22)
        '
        'CmbSites
        '
        Me.CmbSites.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CmbSites.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.CmbSites.Location = New System.Drawing.Point(74, 0)
        Me.CmbSites.Name = "CmbSites"
        Me.CmbSites.Size = New System.Drawing.Size(166, 22)
        Me.CmbSites.TabIndex = 2
        '
        'Label6
        '
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label6.Location = New System.Drawing.Point(0, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(74, 22)
        Me.Label6.Text = "Site:"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CmbTxn)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(240, 24)
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.LblCustomer)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 24)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(240, 16)
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.LblDate)
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 40)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(240, 16)
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.LblStatus)
        Me.Panel4.Controls.Add(Me.Label4)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(0, 56)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(240, 16)
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.PBPower)
        Me.Panel5.Controls.Add(Me.Label5)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel5.Location = New System.Drawing.Point(0, 175)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(240, 16)
        '
        'MuView
        '
        Me.MuView.Text = "View List"
        '
        'MuOffice
        '
        Me.MuOffice.Text = "Office ID"
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.DefaultClose = Mobile_Verification.FormsType.None
        Me.FocusControl = Me.BtGet
        Me.Name = "FrmMain"
        Me.Text = "Main Menu"
        Me.Pan.ResumeLayout(False)
        Me.PanBt.ResumeLayout(False)
        CType(Me.BS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanSite.ResumeLayout(False)
        CType(Me.BSSites, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CmbTxn As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PanBt As System.Windows.Forms.Panel
    Friend WithEvents LblStatus As System.Windows.Forms.Label
    Friend WithEvents LblDate As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LblCustomer As System.Windows.Forms.Label
    Friend WithEvents BtScan As SelectButton
    Friend WithEvents BtExit As SelectButton
    Friend WithEvents BtGet As SelectButton
    Friend WithEvents BtSend As SelectButton
    Friend WithEvents MuSettings As System.Windows.Forms.MenuItem
    Friend WithEvents BS As System.Windows.Forms.BindingSource
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PBPower As System.Windows.Forms.ProgressBar
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Friend WithEvents PanSite As System.Windows.Forms.Panel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CmbSites As System.Windows.Forms.ComboBox
    Friend WithEvents BSSites As System.Windows.Forms.BindingSource
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents MuView As System.Windows.Forms.MenuItem
    Friend WithEvents MuOffice As System.Windows.Forms.MenuItem
End Class
