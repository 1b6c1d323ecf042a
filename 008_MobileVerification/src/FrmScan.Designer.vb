<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmScan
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

    Friend WithEvents DGDetail As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents DGCItem As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents DGCQty As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents DGCCnt As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents MuView As PopMenu
    Friend WithEvents MuSort As System.Windows.Forms.MenuItem
    Friend WithEvents MuDetail As System.Windows.Forms.MenuItem
    Friend WithEvents MuProd As System.Windows.Forms.MenuItem
    Friend WithEvents MuDesc As System.Windows.Forms.MenuItem
    Friend WithEvents MuLoc As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MuShowFilled As System.Windows.Forms.MenuItem
    Friend WithEvents Scan2 As System.Windows.Forms.Label
    Friend WithEvents Scan1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents BtClear As SelectButton
    Friend WithEvents BtAdd As SelectButton
    Friend WithEvents BtDone As SelectButton
    Friend WithEvents BtCancel As SelectButton
    Friend WithEvents BS As System.Windows.Forms.BindingSource
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents DGCUnt As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents PanBin As System.Windows.Forms.Panel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CmbBin As System.Windows.Forms.ComboBox
    Friend WithEvents BSBin As System.Windows.Forms.BindingSource
    Friend WithEvents MuBinFilter As System.Windows.Forms.MenuItem
    Friend WithEvents NumTxtQty As NumericTextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.BS = New System.Windows.Forms.BindingSource(Me.components)
        Me.DGDetail = New System.Windows.Forms.DataGrid()
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle()
        Me.DGCItem = New System.Windows.Forms.DataGridTextBoxColumn()
        Me.DGCQty = New System.Windows.Forms.DataGridTextBoxColumn()
        Me.DGCCnt = New System.Windows.Forms.DataGridTextBoxColumn()
        Me.DGCUnt = New System.Windows.Forms.DataGridTextBoxColumn()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.MuView = New Mobile_Verification.PopMenu(Me)
        Me.MuProd = New System.Windows.Forms.MenuItem()
        Me.MuDesc = New System.Windows.Forms.MenuItem()
        Me.MuLoc = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.MuShowFilled = New System.Windows.Forms.MenuItem()
        Me.MuBinFilter = New System.Windows.Forms.MenuItem()
        Me.MuSort = New System.Windows.Forms.MenuItem()
        Me.MuDetail = New System.Windows.Forms.MenuItem()
        Me.Scan1 = New System.Windows.Forms.Label()
        Me.Scan2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.BtAdd = New SelectButton()
        Me.BtClear = New SelectButton()
        Me.BtCancel = New SelectButton()
        Me.BtDone = New SelectButton()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.NumTxtQty = New Mobile_Verification.NumericTextBox()
        Me.PanBin = New System.Windows.Forms.Panel()
        Me.CmbBin = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.BSBin = New System.Windows.Forms.BindingSource(Me.components)
        Me.Pan.SuspendLayout()
        CType(Me.BS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.PanBin.SuspendLayout()
        CType(Me.BSBin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Pan
        '
        Me.Pan.Controls.Add(Me.DGDetail)
        Me.Pan.Controls.Add(Me.PanBin)
        Me.Pan.Controls.Add(Me.Panel3)
        Me.Pan.Controls.Add(Me.Scan1)
        Me.Pan.Controls.Add(Me.Scan2)
        Me.Pan.Controls.Add(Me.Panel2)
        Me.Pan.Controls.Add(Me.Panel1)
        Me.Pan.Size = New System.Drawing.Size(240, 191)
        '
        'Mu
        '
        Me.Mu.MenuItems.Add(Me.MuView)
        Me.Mu.MenuItems.Add(Me.MuSort)
        Me.Mu.MenuItems.Add(Me.MuDetail)
        '
        'DGDetail
        '
        Me.DGDetail.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.DGDetail.ColumnHeadersVisible = False
        Me.DGDetail.DataSource = Me.BS
        Me.DGDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGDetail.Location = New System.Drawing.Point(0, 20)
        Me.DGDetail.Name = "DGDetail"
        Me.DGDetail.RowHeadersVisible = False
        Me.DGDetail.Size = New System.Drawing.Size(240, 71)
        Me.DGDetail.TabIndex = 0
        Me.DGDetail.TableStyles.Add(Me.DataGridTableStyle1)
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.GridColumnStyles.Add(Me.DGCItem)
        Me.DataGridTableStyle1.GridColumnStyles.Add(Me.DGCQty)
        Me.DataGridTableStyle1.GridColumnStyles.Add(Me.DGCCnt)
        Me.DataGridTableStyle1.GridColumnStyles.Add(Me.DGCUnt)
        Me.DataGridTableStyle1.MappingName = "DETAILTOTAL"
        '
        'DGCItem
        '
        Me.DGCItem.Format = ""
        Me.DGCItem.FormatInfo = Nothing
        Me.DGCItem.HeaderText = "Item"
        Me.DGCItem.MappingName = "NAME"
        '
        'DGCQty
        '
        Me.DGCQty.Format = ""
        Me.DGCQty.FormatInfo = Nothing
        Me.DGCQty.HeaderText = "Qty"
        Me.DGCQty.MappingName = "QTY"
        Me.DGCQty.NullText = "0"
        '
        'DGCCnt
        '
        Me.DGCCnt.Format = ""
        Me.DGCCnt.FormatInfo = Nothing
        Me.DGCCnt.HeaderText = "Scanned"
        Me.DGCCnt.MappingName = "CNT"
        '
        'DGCUnt
        '
        Me.DGCUnt.Format = ""
        Me.DGCUnt.FormatInfo = Nothing
        Me.DGCUnt.MappingName = "UNT"
        Me.DGCUnt.Width = 20
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(92, 20)
        Me.Label1.Text = "Product Code"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(196, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(57, 20)
        Me.Label2.Text = "Scanned"
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(131, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 20)
        Me.Label3.Text = "Remaining"
        '
        'MuView
        '
        Me.MuView.MenuItems.Add(Me.MuProd)
        Me.MuView.MenuItems.Add(Me.MuDesc)
        Me.MuView.MenuItems.Add(Me.MuLoc)
        Me.MuView.MenuItems.Add(Me.MenuItem1)
        Me.MuView.MenuItems.Add(Me.MuShowFilled)
        Me.MuView.MenuItems.Add(Me.MuBinFilter)
        Me.MuView.Text = "View"
        '
        'MuProd
        '
        Me.MuProd.Checked = True
        Me.MuProd.Enabled = False
        Me.MuProd.Text = "Product Code"
        '
        'MuDesc
        '
        Me.MuDesc.Text = "Description"
        '
        'MuLoc
        '
        Me.MuLoc.Text = "Location"
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "-"
        '
        'MuShowFilled
        '
        Me.MuShowFilled.Checked = True
        Me.MuShowFilled.Text = "Show Filled Lines"
        '
        'MuBinFilter
        '
        Me.MuBinFilter.Checked = True
        Me.MuBinFilter.Text = "Filter By Bin"
        '
        'MuSort
        '
        Me.MuSort.Text = "Sort"
        '
        'MuDetail
        '
        Me.MuDetail.Text = "Detail"
        '
        'Scan1
        '
        Me.Scan1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Scan1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Scan1.Location = New System.Drawing.Point(0, 137)
        Me.Scan1.Name = "Scan1"
        Me.Scan1.Size = New System.Drawing.Size(240, 14)
        Me.Scan1.Text = "lbl"
        '
        'Scan2
        '
        Me.Scan2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Scan2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Scan2.Location = New System.Drawing.Point(0, 151)
        Me.Scan2.Name = "Scan2"
        Me.Scan2.Size = New System.Drawing.Size(240, 14)
        Me.Scan2.Text = "lbl"
        '
        'Label4
        '
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.Label4.Location = New System.Drawing.Point(113, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(42, 24)
        Me.Label4.Text = "Qty:"
        '
        'BtAdd
        '
        Me.BtAdd.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtAdd.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtAdd.Location = New System.Drawing.Point(72, 0)
        Me.BtAdd.Name = "BtAdd"
        Me.BtAdd.Size = New System.Drawing.Size(41, 24)
        Me.BtAdd.TabIndex = 18
        Me.BtAdd.Text = "Add"
        '
        'BtClear
        '
        Me.BtClear.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtClear.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtClear.Location = New System.Drawing.Point(0, 0)
        Me.BtClear.Name = "BtClear"
        Me.BtClear.Size = New System.Drawing.Size(72, 24)
        Me.BtClear.TabIndex = 19
        Me.BtClear.Text = "Clr Line"
        '
        'BtCancel
        '
        Me.BtCancel.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtCancel.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtCancel.Location = New System.Drawing.Point(0, 0)
        Me.BtCancel.Name = "BtCancel"
        Me.BtCancel.Size = New System.Drawing.Size(113, 26)
        Me.BtCancel.TabIndex = 21
        Me.BtCancel.Text = "Cancel"
        '
        'BtDone
        '
        Me.BtDone.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtDone.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtDone.Location = New System.Drawing.Point(113, 0)
        Me.BtDone.Name = "BtDone"
        Me.BtDone.Size = New System.Drawing.Size(127, 26)
        Me.BtDone.TabIndex = 22
        Me.BtDone.Text = "Done"
        '
        'Label5
        '
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label5.Location = New System.Drawing.Point(212, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(28, 20)
        Me.Label5.Text = "Unt"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(240, 20)
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.BtDone)
        Me.Panel2.Controls.Add(Me.BtCancel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 165)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(240, 26)
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.NumTxtQty)
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Controls.Add(Me.BtAdd)
        Me.Panel3.Controls.Add(Me.BtClear)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 113)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(240, 24)
        '
        'NumTxtQty
        '
        Me.NumTxtQty.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NumTxtQty.Location = New System.Drawing.Point(155, 0)
        Me.NumTxtQty.Maximum = New Decimal(New Integer() {999999, 0, 0, 0})
        Me.NumTxtQty.Name = "NumTxtQty"
        Me.NumTxtQty.Size = New System.Drawing.Size(85, 24)
        Me.NumTxtQty.TabIndex = 17
        '
        'PanBin
        '
        Me.PanBin.Controls.Add(Me.CmbBin)
        Me.PanBin.Controls.Add(Me.Label6)
        Me.PanBin.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanBin.Location = New System.Drawing.Point(0, 91)
        Me.PanBin.Name = "PanBin"
        Me.PanBin.Size = New System.Drawing.Size(240, 22)
        '
        'CmbBin
        '
        Me.CmbBin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CmbBin.Location = New System.Drawing.Point(92, 0)
        Me.CmbBin.Name = "CmbBin"
        Me.CmbBin.Size = New System.Drawing.Size(148, 23)
        Me.CmbBin.TabIndex = 2
        '
        'Label6
        '
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label6.Location = New System.Drawing.Point(0, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(92, 22)
        Me.Label6.Text = "Bin Location:"
        '
        'FrmScan
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 294)
        Me.FocusControl = Me.NumTxtQty
        Me.Name = "FrmScan"
        Me.Text = "Scan"
        Me.Pan.ResumeLayout(False)
        CType(Me.BS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.PanBin.ResumeLayout(False)
        CType(Me.BSBin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
