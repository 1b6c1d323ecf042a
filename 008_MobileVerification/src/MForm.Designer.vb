<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class MForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MForm))
        Me.Pan = New System.Windows.Forms.Panel
        Me.Mu = New System.Windows.Forms.MainMenu
        Me.MuKey = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'Pan
        '
        Me.Pan.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Pan.Location = New System.Drawing.Point(0, 0)
        Me.Pan.Name = "Pan"
        Me.Pan.Size = New System.Drawing.Size(240, 191)
        '
        'Mu
        '
        Me.Mu.MenuItems.Add(Me.MuKey)
        '
        'MuKey
        '
        Me.MuKey.Text = "Keys"
        '
        'MForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(240, 294)
        Me.Controls.Add(Me.Pan)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Menu = Me.Mu
        Me.MinimizeBox = False
        Me.Name = "MForm"
        Me.Text = "MForm"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Protected WithEvents Pan As System.Windows.Forms.Panel
    Protected WithEvents Mu As System.Windows.Forms.MainMenu
    Friend WithEvents MuKey As System.Windows.Forms.MenuItem
End Class
