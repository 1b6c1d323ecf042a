<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmScanKeys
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
        Me.Bt9 = New Mobile_Verification.SelectButton()
        Me.Bt6 = New Mobile_Verification.SelectButton()
        Me.Bt1 = New Mobile_Verification.SelectButton()
        Me.Bt4 = New Mobile_Verification.SelectButton()
        Me.Bt5 = New Mobile_Verification.SelectButton()
        Me.Bt8 = New Mobile_Verification.SelectButton()
        Me.Bt7 = New Mobile_Verification.SelectButton()
        Me.Bt2 = New Mobile_Verification.SelectButton()
        Me.Bt3 = New Mobile_Verification.SelectButton()
        Me.Bt0 = New Mobile_Verification.SelectButton()
        Me.Scan1 = New System.Windows.Forms.Label()
        Me.Scan2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.BtAdd = New Mobile_Verification.SelectButton()
        Me.BtClear = New Mobile_Verification.SelectButton()
        Me.BtBack = New Mobile_Verification.SelectButton()
        Me.BtCancel = New Mobile_Verification.SelectButton()
        Me.BtDone = New Mobile_Verification.SelectButton()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.NumTxtQty = New Mobile_Verification.NumericTextBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.PanBin = New System.Windows.Forms.Panel()
        Me.CmbBin = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.BSBin = New System.Windows.Forms.BindingSource(Me.components)
        Me.Pan.SuspendLayout()
        CType(Me.BS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.PanBin.SuspendLayout()
        CType(Me.BSBin, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Pan
        '
        Me.Pan.Controls.Add(Me.DGDetail)
        Me.Pan.Controls.Add(Me.Panel7)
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
        Me.DGDetail.Location = New System.Drawing.Point(0, 14)
        Me.DGDetail.Name = "DGDetail"
        Me.DGDetail.RowHeadersVisible = False
        Me.DGDetail.Size = New System.Drawing.Size(240, 37)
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
        Me.DGCUnt.Width = 15
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 20)
        Me.Label1.Text = "Product Code"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(155, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(57, 20)
        Me.Label2.Text = "Scanned"
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(90, 0)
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
        'Bt9
        '
        Me.Bt9.Dock = System.Windows.Forms.DockStyle.Right
        Me.Bt9.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Bt9.Location = New System.Drawing.Point(72, 0)
        Me.Bt9.Name = "Bt9"
        Me.Bt9.Size = New System.Drawing.Size(36, 26)
        Me.Bt9.TabIndex = 6
        Me.Bt9.Text = "9"
        '
        'Bt6
        '
        Me.Bt6.Dock = System.Windows.Forms.DockStyle.Right
        Me.Bt6.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Bt6.Location = New System.Drawing.Point(72, 0)
        Me.Bt6.Name = "Bt6"
        Me.Bt6.Size = New System.Drawing.Size(36, 26)
        Me.Bt6.TabIndex = 9
        Me.Bt6.Text = "6"
        '
        'Bt1
        '
        Me.Bt1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Bt1.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Bt1.Location = New System.Drawing.Point(0, 0)
        Me.Bt1.Name = "Bt1"
        Me.Bt1.Size = New System.Drawing.Size(36, 26)
        Me.Bt1.TabIndex = 10
        Me.Bt1.Text = "1"
        '
        'Bt4
        '
        Me.Bt4.Dock = System.Windows.Forms.DockStyle.Left
        Me.Bt4.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Bt4.Location = New System.Drawing.Point(0, 0)
        Me.Bt4.Name = "Bt4"
        Me.Bt4.Size = New System.Drawing.Size(36, 26)
        Me.Bt4.TabIndex = 7
        Me.Bt4.Text = "4"
        '
        'Bt5
        '
        Me.Bt5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Bt5.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Bt5.Location = New System.Drawing.Point(36, 0)
        Me.Bt5.Name = "Bt5"
        Me.Bt5.Size = New System.Drawing.Size(36, 26)
        Me.Bt5.TabIndex = 8
        Me.Bt5.Text = "5"
        '
        'Bt8
        '
        Me.Bt8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Bt8.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Bt8.Location = New System.Drawing.Point(36, 0)
        Me.Bt8.Name = "Bt8"
        Me.Bt8.Size = New System.Drawing.Size(36, 26)
        Me.Bt8.TabIndex = 5
        Me.Bt8.Text = "8"
        '
        'Bt7
        '
        Me.Bt7.Dock = System.Windows.Forms.DockStyle.Left
        Me.Bt7.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Bt7.Location = New System.Drawing.Point(0, 0)
        Me.Bt7.Name = "Bt7"
        Me.Bt7.Size = New System.Drawing.Size(36, 26)
        Me.Bt7.TabIndex = 4
        Me.Bt7.Text = "7"
        '
        'Bt2
        '
        Me.Bt2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Bt2.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Bt2.Location = New System.Drawing.Point(36, 0)
        Me.Bt2.Name = "Bt2"
        Me.Bt2.Size = New System.Drawing.Size(36, 26)
        Me.Bt2.TabIndex = 11
        Me.Bt2.Text = "2"
        '
        'Bt3
        '
        Me.Bt3.Dock = System.Windows.Forms.DockStyle.Right
        Me.Bt3.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Bt3.Location = New System.Drawing.Point(72, 0)
        Me.Bt3.Name = "Bt3"
        Me.Bt3.Size = New System.Drawing.Size(36, 26)
        Me.Bt3.TabIndex = 12
        Me.Bt3.Text = "3"
        '
        'Bt0
        '
        Me.Bt0.Dock = System.Windows.Forms.DockStyle.Left
        Me.Bt0.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Bt0.Location = New System.Drawing.Point(0, 78)
        Me.Bt0.Name = "Bt0"
        Me.Bt0.Size = New System.Drawing.Size(51, 28)
        Me.Bt0.TabIndex = 13
        Me.Bt0.Text = "0"
        '
        'Scan1
        '
        Me.Scan1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Scan1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Scan1.Location = New System.Drawing.Point(0, 0)
        Me.Scan1.Name = "Scan1"
        Me.Scan1.Size = New System.Drawing.Size(151, 16)
        Me.Scan1.Text = "lbl"
        '
        'Scan2
        '
        Me.Scan2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Scan2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Scan2.Location = New System.Drawing.Point(0, 16)
        Me.Scan2.Name = "Scan2"
        Me.Scan2.Size = New System.Drawing.Size(151, 16)
        Me.Scan2.Text = "lbl"
        '
        'Label4
        '
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.Label4.Location = New System.Drawing.Point(108, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(47, 22)
        Me.Label4.Text = "Qty:"
        '
        'BtAdd
        '
        Me.BtAdd.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtAdd.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BtAdd.Location = New System.Drawing.Point(108, 22)
        Me.BtAdd.Name = "BtAdd"
        Me.BtAdd.Size = New System.Drawing.Size(132, 21)
        Me.BtAdd.TabIndex = 18
        Me.BtAdd.Text = "Add"
        '
        'BtClear
        '
        Me.BtClear.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtClear.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BtClear.Location = New System.Drawing.Point(108, 43)
        Me.BtClear.Name = "BtClear"
        Me.BtClear.Size = New System.Drawing.Size(132, 21)
        Me.BtClear.TabIndex = 19
        Me.BtClear.Text = "Clear Line"
        '
        'BtBack
        '
        Me.BtBack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtBack.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.BtBack.Location = New System.Drawing.Point(51, 78)
        Me.BtBack.Name = "BtBack"
        Me.BtBack.Size = New System.Drawing.Size(57, 28)
        Me.BtBack.TabIndex = 20
        Me.BtBack.Text = "Bksp"
        '
        'BtCancel
        '
        Me.BtCancel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtCancel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BtCancel.Location = New System.Drawing.Point(108, 64)
        Me.BtCancel.Name = "BtCancel"
        Me.BtCancel.Size = New System.Drawing.Size(132, 21)
        Me.BtCancel.TabIndex = 21
        Me.BtCancel.Text = "Cancel"
        '
        'BtDone
        '
        Me.BtDone.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtDone.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.BtDone.Location = New System.Drawing.Point(108, 85)
        Me.BtDone.Name = "BtDone"
        Me.BtDone.Size = New System.Drawing.Size(132, 21)
        Me.BtDone.TabIndex = 22
        Me.BtDone.Text = "Done"
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label5.Location = New System.Drawing.Point(210, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(27, 20)
        Me.Label5.Text = "Unt"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(240, 14)
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.NumTxtQty)
        Me.Panel2.Controls.Add(Me.BtAdd)
        Me.Panel2.Controls.Add(Me.BtClear)
        Me.Panel2.Controls.Add(Me.BtCancel)
        Me.Panel2.Controls.Add(Me.BtDone)
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 85)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(240, 106)
        '
        'NumTxtQty
        '
        Me.NumTxtQty.Dock = System.Windows.Forms.DockStyle.Right
        Me.NumTxtQty.Location = New System.Drawing.Point(155, 0)
        Me.NumTxtQty.Maximum = New Decimal(New Integer() {999999, 0, 0, 0})
        Me.NumTxtQty.Name = "NumTxtQty"
        Me.NumTxtQty.Size = New System.Drawing.Size(85, 22)
        Me.NumTxtQty.TabIndex = 17
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.BtBack)
        Me.Panel3.Controls.Add(Me.Bt0)
        Me.Panel3.Controls.Add(Me.Panel6)
        Me.Panel3.Controls.Add(Me.Panel5)
        Me.Panel3.Controls.Add(Me.Panel4)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(108, 106)
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.Bt2)
        Me.Panel6.Controls.Add(Me.Bt3)
        Me.Panel6.Controls.Add(Me.Bt1)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(0, 52)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(108, 26)
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Bt5)
        Me.Panel5.Controls.Add(Me.Bt6)
        Me.Panel5.Controls.Add(Me.Bt4)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(0, 26)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(108, 26)
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Bt8)
        Me.Panel4.Controls.Add(Me.Bt9)
        Me.Panel4.Controls.Add(Me.Bt7)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(108, 26)
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.Panel8)
        Me.Panel7.Controls.Add(Me.PanBin)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel7.Location = New System.Drawing.Point(0, 51)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(240, 34)
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.Scan2)
        Me.Panel8.Controls.Add(Me.Scan1)
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel8.Location = New System.Drawing.Point(89, 0)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(151, 34)
        '
        'PanBin
        '
        Me.PanBin.Controls.Add(Me.CmbBin)
        Me.PanBin.Controls.Add(Me.Label6)
        Me.PanBin.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanBin.Location = New System.Drawing.Point(0, 0)
        Me.PanBin.Name = "PanBin"
        Me.PanBin.Size = New System.Drawing.Size(89, 34)
        '
        'CmbBin
        '
        Me.CmbBin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CmbBin.Location = New System.Drawing.Point(0, 12)
        Me.CmbBin.Name = "CmbBin"
        Me.CmbBin.Size = New System.Drawing.Size(89, 23)
        Me.CmbBin.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label6.Location = New System.Drawing.Point(0, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(89, 12)
        Me.Label6.Text = "Bin Location:"
        '
        'FrmScanKeys
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 294)
        Me.Name = "FrmScanKeys"
        Me.Text = "Scan"
        Me.Pan.ResumeLayout(False)
        CType(Me.BS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.PanBin.ResumeLayout(False)
        CType(Me.BSBin, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DGDetail As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents DGCItem As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents DGCQty As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents DGCCnt As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents MuView As Mobile_Verification.PopMenu
    Friend WithEvents MuSort As System.Windows.Forms.MenuItem
    Friend WithEvents MuDetail As System.Windows.Forms.MenuItem
    Friend WithEvents MuProd As System.Windows.Forms.MenuItem
    Friend WithEvents MuDesc As System.Windows.Forms.MenuItem
    Friend WithEvents MuLoc As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MuShowFilled As System.Windows.Forms.MenuItem
    Friend WithEvents Bt1 As Mobile_Verification.SelectButton
    Friend WithEvents Bt6 As Mobile_Verification.SelectButton
    Friend WithEvents Bt5 As Mobile_Verification.SelectButton
    Friend WithEvents Bt4 As Mobile_Verification.SelectButton
    Friend WithEvents Bt9 As Mobile_Verification.SelectButton
    Friend WithEvents Bt8 As Mobile_Verification.SelectButton
    Friend WithEvents Bt2 As Mobile_Verification.SelectButton
    Friend WithEvents Bt7 As Mobile_Verification.SelectButton
    Friend WithEvents Bt0 As Mobile_Verification.SelectButton
    Friend WithEvents Bt3 As Mobile_Verification.SelectButton
    Friend WithEvents Scan2 As System.Windows.Forms.Label
    Friend WithEvents Scan1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents BtClear As Mobile_Verification.SelectButton
    Friend WithEvents BtAdd As Mobile_Verification.SelectButton
    Friend WithEvents BtBack As Mobile_Verification.SelectButton
    Friend WithEvents BtDone As Mobile_Verification.SelectButton
    Friend WithEvents BtCancel As Mobile_Verification.SelectButton
    Friend WithEvents BS As System.Windows.Forms.BindingSource
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents DGCUnt As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents PanBin As System.Windows.Forms.Panel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CmbBin As System.Windows.Forms.ComboBox
    Friend WithEvents BSBin As System.Windows.Forms.BindingSource
    Friend WithEvents MuBinFilter As System.Windows.Forms.MenuItem
    Friend WithEvents NumTxtQty As Mobile_Verification.NumericTextBox

End Class
