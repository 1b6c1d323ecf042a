Imports ScannerBase

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmRestore
    Inherits MForm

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
        Me.LBFiles = New System.Windows.Forms.ListBox
        Me.MuRestore = New System.Windows.Forms.MenuItem
        Me.MuClose = New System.Windows.Forms.MenuItem
        Me.Timer = New System.Windows.Forms.Timer
        Me.Pan.SuspendLayout()
        Me.SuspendLayout()
        '
        'Pan
        '
        Me.Pan.Controls.Add(Me.LBFiles)
        Me.Pan.Size = New System.Drawing.Size(240, 191)
        '
        'Mu
        '
        Me.Mu.MenuItems.Add(Me.MuRestore)
        Me.Mu.MenuItems.Add(Me.MuClose)
        '
        'LBFiles
        '
        Me.LBFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LBFiles.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.LBFiles.Location = New System.Drawing.Point(0, 0)
        Me.LBFiles.Name = "LBFiles"
        Me.LBFiles.Size = New System.Drawing.Size(240, 182)
        Me.LBFiles.TabIndex = 0
        '
        'MuRestore
        '
        Me.MuRestore.Text = "Restore"
        '
        'MuClose
        '
        Me.MuClose.Text = "Close"
        '
        'FrmRestore
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 294)
        Me.Name = "FrmRestore"
        Me.Text = "Restore From Backup"
        Me.Pan.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LBFiles As System.Windows.Forms.ListBox
    Friend WithEvents MuRestore As System.Windows.Forms.MenuItem
    Friend WithEvents MuClose As System.Windows.Forms.MenuItem
    Friend WithEvents Timer As System.Windows.Forms.Timer
End Class
