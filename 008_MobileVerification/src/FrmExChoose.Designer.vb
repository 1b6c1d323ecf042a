<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmExChoose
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BtBack = New Mobile_Verification.SelectButton()
        Me.BtSend = New Mobile_Verification.SelectButton()
        Me.LV = New System.Windows.Forms.ListView()
        Me.LVName = New System.Windows.Forms.ColumnHeader()
        Me.LVStatus = New System.Windows.Forms.ColumnHeader()
        Me.PanLV = New System.Windows.Forms.Panel()
        Me.CMSelect = New System.Windows.Forms.ContextMenu()
        Me.MuSelectAll = New System.Windows.Forms.MenuItem()
        Me.MuSelectNone = New System.Windows.Forms.MenuItem()
        Me.MuSelectFilled = New System.Windows.Forms.MenuItem()
        Me.MuSelectShort = New System.Windows.Forms.MenuItem()
        Me.MuSelectOver = New System.Windows.Forms.MenuItem()
        Me.MuSelectOpen = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.MuUnselectOpen = New System.Windows.Forms.MenuItem()
        Me.MuUnselectShort = New System.Windows.Forms.MenuItem()
        Me.MuUnselectFilled = New System.Windows.Forms.MenuItem()
        Me.MuUnselectOver = New System.Windows.Forms.MenuItem()
        Me.MenuItem11 = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.Pan.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PanLV.SuspendLayout()
        Me.SuspendLayout()
        '
        'Pan
        '
        Me.Pan.Controls.Add(Me.PanLV)
        Me.Pan.Controls.Add(Me.Panel1)
        Me.Pan.Size = New System.Drawing.Size(240, 191)
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BtBack)
        Me.Panel1.Controls.Add(Me.BtSend)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 161)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(240, 30)
        '
        'BtBack
        '
        Me.BtBack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtBack.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtBack.Location = New System.Drawing.Point(0, 0)
        Me.BtBack.Name = "BtBack"
        Me.BtBack.Size = New System.Drawing.Size(74, 30)
        Me.BtBack.TabIndex = 0
        Me.BtBack.Text = "Back"
        '
        'BtSend
        '
        Me.BtSend.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtSend.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtSend.Location = New System.Drawing.Point(74, 0)
        Me.BtSend.Name = "BtSend"
        Me.BtSend.Size = New System.Drawing.Size(166, 30)
        Me.BtSend.TabIndex = 1
        Me.BtSend.Text = "Send Checked"
        '
        'LV
        '
        Me.LV.CheckBoxes = True
        Me.LV.Columns.Add(Me.LVName)
        Me.LV.Columns.Add(Me.LVStatus)
        Me.LV.ContextMenu = Me.CMSelect
        Me.LV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LV.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LV.FullRowSelect = True
        Me.LV.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.LV.Location = New System.Drawing.Point(0, 0)
        Me.LV.Name = "LV"
        Me.LV.Size = New System.Drawing.Size(240, 161)
        Me.LV.TabIndex = 2
        Me.LV.View = System.Windows.Forms.View.Details
        '
        'LVName
        '
        Me.LVName.Text = "Number"
        Me.LVName.Width = 156
        '
        'LVStatus
        '
        Me.LVStatus.Text = "Status"
        Me.LVStatus.Width = 66
        '
        'PanLV
        '
        Me.PanLV.Controls.Add(Me.LV)
        Me.PanLV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanLV.Location = New System.Drawing.Point(0, 0)
        Me.PanLV.Name = "PanLV"
        Me.PanLV.Size = New System.Drawing.Size(240, 161)
        '
        'CMSelect
        '
        Me.CMSelect.MenuItems.Add(Me.MuSelectAll)
        Me.CMSelect.MenuItems.Add(Me.MenuItem5)
        Me.CMSelect.MenuItems.Add(Me.MenuItem1)
        Me.CMSelect.MenuItems.Add(Me.MenuItem2)
        Me.CMSelect.MenuItems.Add(Me.MenuItem11)
        Me.CMSelect.MenuItems.Add(Me.MuSelectNone)
        '
        'MuSelectAll
        '
        Me.MuSelectAll.Text = "Select All"
        '
        'MuSelectNone
        '
        Me.MuSelectNone.Text = "Select None"
        '
        'MuSelectFilled
        '
        Me.MuSelectFilled.Text = "Filled"
        '
        'MuSelectShort
        '
        Me.MuSelectShort.Text = "Short"
        '
        'MuSelectOver
        '
        Me.MuSelectOver.Text = "Over"
        '
        'MuSelectOpen
        '
        Me.MuSelectOpen.Text = "Open"
        '
        'MenuItem5
        '
        Me.MenuItem5.Text = "-"
        '
        'MuUnselectOpen
        '
        Me.MuUnselectOpen.Text = "Open"
        '
        'MuUnselectShort
        '
        Me.MuUnselectShort.Text = "Short"
        '
        'MuUnselectFilled
        '
        Me.MuUnselectFilled.Text = "Filled"
        '
        'MuUnselectOver
        '
        Me.MuUnselectOver.Text = "Over"
        '
        'MenuItem11
        '
        Me.MenuItem11.Text = "-"
        '
        'MenuItem1
        '
        Me.MenuItem1.MenuItems.Add(Me.MuSelectOpen)
        Me.MenuItem1.MenuItems.Add(Me.MuSelectShort)
        Me.MenuItem1.MenuItems.Add(Me.MuSelectFilled)
        Me.MenuItem1.MenuItems.Add(Me.MuSelectOver)
        Me.MenuItem1.Text = "Select"
        '
        'MenuItem2
        '
        Me.MenuItem2.MenuItems.Add(Me.MuUnselectOpen)
        Me.MenuItem2.MenuItems.Add(Me.MuUnselectShort)
        Me.MenuItem2.MenuItems.Add(Me.MuUnselectFilled)
        Me.MenuItem2.MenuItems.Add(Me.MuUnselectOver)
        Me.MenuItem2.Text = "Unselect"
        '
        'FrmExChoose
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 294)
        Me.FocusControl = Me.BtBack
        Me.Name = "FrmExChoose"
        Me.Text = "{0} On Device"
        Me.Pan.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.PanLV.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BtBack As SelectButton
    Friend WithEvents BtSend As SelectButton
    Friend WithEvents LV As System.Windows.Forms.ListView
    Friend WithEvents LVName As System.Windows.Forms.ColumnHeader
    Friend WithEvents LVStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents PanLV As System.Windows.Forms.Panel
    Friend WithEvents CMSelect As System.Windows.Forms.ContextMenu
    Friend WithEvents MuSelectAll As System.Windows.Forms.MenuItem
    Friend WithEvents MuSelectNone As System.Windows.Forms.MenuItem
    Friend WithEvents MuSelectFilled As System.Windows.Forms.MenuItem
    Friend WithEvents MuSelectShort As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MuSelectOpen As System.Windows.Forms.MenuItem
    Friend WithEvents MuSelectOver As System.Windows.Forms.MenuItem
    Friend WithEvents MuUnselectOpen As System.Windows.Forms.MenuItem
    Friend WithEvents MuUnselectShort As System.Windows.Forms.MenuItem
    Friend WithEvents MuUnselectFilled As System.Windows.Forms.MenuItem
    Friend WithEvents MuUnselectOver As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
End Class
