<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmIO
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
        Me.BtExit = New Mobile_Verification.SelectButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.Timer = New System.Windows.Forms.Timer
        Me.TxtList = New System.Windows.Forms.TextBox
        Me.MuReload = New System.Windows.Forms.MenuItem
        Me.PnBar = New System.Windows.Forms.Panel
        Me.PB = New System.Windows.Forms.ProgressBar
        Me.LblStatus = New System.Windows.Forms.Label
        Me.Pan.SuspendLayout()
        Me.PnBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'Pan
        '
        Me.Pan.Controls.Add(Me.TxtList)
        Me.Pan.Controls.Add(Me.Label1)
        Me.Pan.Controls.Add(Me.BtExit)
        Me.Pan.Controls.Add(Me.PnBar)
        Me.Pan.Size = New System.Drawing.Size(240, 191)
        '
        'Mu
        '
        Me.Mu.MenuItems.Add(Me.MuReload)
        '
        'BtExit
        '
        Me.BtExit.BackColor = System.Drawing.SystemColors.Control
        Me.BtExit.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtExit.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.BtExit.Location = New System.Drawing.Point(0, 133)
        Me.BtExit.Name = "BtExit"
        Me.BtExit.Size = New System.Drawing.Size(240, 29)
        Me.BtExit.TabIndex = 0
        Me.BtExit.Text = "Done"
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(240, 22)
        Me.Label1.Text = "Invoices On Handheld:"
        '
        'Timer
        '
        '
        'TxtList
        '
        Me.TxtList.AcceptsReturn = True
        Me.TxtList.AcceptsTab = True
        Me.TxtList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtList.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.TxtList.Location = New System.Drawing.Point(0, 22)
        Me.TxtList.Multiline = True
        Me.TxtList.Name = "TxtList"
        Me.TxtList.ReadOnly = True
        Me.TxtList.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtList.Size = New System.Drawing.Size(240, 111)
        Me.TxtList.TabIndex = 2
        Me.TxtList.TabStop = False
        Me.TxtList.WordWrap = False
        '
        'MuReload
        '
        Me.MuReload.Text = "Restore From Backup"
        '
        'PnBar
        '
        Me.PnBar.Controls.Add(Me.LblStatus)
        Me.PnBar.Controls.Add(Me.PB)
        Me.PnBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PnBar.Location = New System.Drawing.Point(0, 162)
        Me.PnBar.Name = "PnBar"
        Me.PnBar.Size = New System.Drawing.Size(240, 29)
        Me.PnBar.Visible = False
        '
        'PB
        '
        Me.PB.Dock = System.Windows.Forms.DockStyle.Top
        Me.PB.Location = New System.Drawing.Point(0, 0)
        Me.PB.Name = "PB"
        Me.PB.Size = New System.Drawing.Size(240, 14)
        '
        'LblStatus
        '
        Me.LblStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblStatus.Location = New System.Drawing.Point(0, 14)
        Me.LblStatus.Name = "LblStatus"
        Me.LblStatus.Size = New System.Drawing.Size(240, 15)
        Me.LblStatus.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'FrmIO
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Name = "FrmIO"
        Me.Text = ""
        Me.Pan.ResumeLayout(False)
        Me.PnBar.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BtExit As Mobile_Verification.SelectButton
    Friend WithEvents TxtList As System.Windows.Forms.TextBox
    Friend WithEvents Timer As System.Windows.Forms.Timer
    Friend WithEvents MuReload As System.Windows.Forms.MenuItem
    Friend WithEvents PnBar As System.Windows.Forms.Panel
    Friend WithEvents LblStatus As System.Windows.Forms.Label
    Friend WithEvents PB As System.Windows.Forms.ProgressBar
End Class
