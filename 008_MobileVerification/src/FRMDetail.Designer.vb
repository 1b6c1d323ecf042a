<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmDetail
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.LblItem = New System.Windows.Forms.Label
        Me.DGLI = New System.Windows.Forms.DataGrid
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle
        Me.DGCValue = New System.Windows.Forms.DataGridTextBoxColumn
        Me.DGCCnt = New System.Windows.Forms.DataGridTextBoxColumn
        Me.TxtValue = New System.Windows.Forms.TextBox
        Me.MuAdd = New System.Windows.Forms.MenuItem
        Me.MuRemove = New System.Windows.Forms.MenuItem
        Me.MuDone = New System.Windows.Forms.MenuItem
        Me.BS = New System.Windows.Forms.BindingSource(Me.components)
        Me.Label2 = New System.Windows.Forms.Label
        Me.MULIType = New System.Windows.Forms.MenuItem
        Me.MuLINone = New System.Windows.Forms.MenuItem
        Me.MuLISer = New System.Windows.Forms.MenuItem
        Me.MuLILot = New System.Windows.Forms.MenuItem
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.NumTxt = New Mobile_Verification.NumericTextBox
        Me.Pan.SuspendLayout()
        CType(Me.BS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Pan
        '
        Me.Pan.Controls.Add(Me.NumTxt)
        Me.Pan.Controls.Add(Me.Label7)
        Me.Pan.Controls.Add(Me.Label6)
        Me.Pan.Controls.Add(Me.Label5)
        Me.Pan.Controls.Add(Me.Label3)
        Me.Pan.Controls.Add(Me.Label4)
        Me.Pan.Controls.Add(Me.LblItem)
        Me.Pan.Controls.Add(Me.Label1)
        Me.Pan.Controls.Add(Me.Label2)
        Me.Pan.Controls.Add(Me.TxtValue)
        Me.Pan.Controls.Add(Me.DGLI)
        Me.Pan.Size = New System.Drawing.Size(240, 191)
        '
        'Mu
        '
        Me.Mu.MenuItems.Add(Me.MuAdd)
        Me.Mu.MenuItems.Add(Me.MuRemove)
        Me.Mu.MenuItems.Add(Me.MuDone)
        Me.Mu.MenuItems.Add(Me.MULIType)
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 20)
        Me.Label1.Text = "Item:"
        '
        'LblItem
        '
        Me.LblItem.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblItem.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.LblItem.Location = New System.Drawing.Point(43, 0)
        Me.LblItem.Name = "LblItem"
        Me.LblItem.Size = New System.Drawing.Size(144, 20)
        '
        'DGLI
        '
        Me.DGLI.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGLI.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.DGLI.ColumnHeadersVisible = False
        Me.DGLI.Location = New System.Drawing.Point(0, 21)
        Me.DGLI.Name = "DGLI"
        Me.DGLI.RowHeadersVisible = False
        Me.DGLI.Size = New System.Drawing.Size(240, 101)
        Me.DGLI.TabIndex = 3
        Me.DGLI.TableStyles.Add(Me.DataGridTableStyle1)
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.GridColumnStyles.Add(Me.DGCValue)
        Me.DataGridTableStyle1.GridColumnStyles.Add(Me.DGCCnt)
        Me.DataGridTableStyle1.MappingName = "LINES"
        '
        'DGCValue
        '
        Me.DGCValue.Format = ""
        Me.DGCValue.FormatInfo = Nothing
        Me.DGCValue.HeaderText = "Value"
        Me.DGCValue.MappingName = "VALUE"
        '
        'DGCCnt
        '
        Me.DGCCnt.Format = ""
        Me.DGCCnt.FormatInfo = Nothing
        '
        'TxtValue
        '
        Me.TxtValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtValue.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.TxtValue.Location = New System.Drawing.Point(0, 167)
        Me.TxtValue.MaxLength = 40
        Me.TxtValue.Name = "TxtValue"
        Me.TxtValue.Size = New System.Drawing.Size(239, 24)
        Me.TxtValue.TabIndex = 5
        '
        'MuAdd
        '
        Me.MuAdd.Text = "Add"
        '
        'MuRemove
        '
        Me.MuRemove.Text = "Remove"
        '
        'MuDone
        '
        Me.MuDone.Text = "Done"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(193, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(46, 20)
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'MULIType
        '
        Me.MULIType.MenuItems.Add(Me.MuLINone)
        Me.MULIType.MenuItems.Add(Me.MuLISer)
        Me.MULIType.MenuItems.Add(Me.MuLILot)
        Me.MULIType.Text = "Type"
        '
        'MuLINone
        '
        Me.MuLINone.Text = "None"
        '
        'MuLISer
        '
        Me.MuLISer.Text = "Serial Number"
        '
        'MuLILot
        '
        Me.MuLILot.Text = "Lot Number"
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(131, 122)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(65, 15)
        Me.Label3.Text = "Scanned:"
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label4.Location = New System.Drawing.Point(0, 122)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(81, 20)
        Me.Label4.Text = "Remaining:"
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label5.Location = New System.Drawing.Point(71, 122)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(44, 20)
        Me.Label5.Text = "0"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label6.Location = New System.Drawing.Point(190, 122)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(44, 20)
        Me.Label6.Text = "0"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label7.Location = New System.Drawing.Point(0, 142)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(115, 20)
        Me.Label7.Text = "Scan Quantity:"
        '
        'NumTxt
        '
        Me.NumTxt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NumTxt.Location = New System.Drawing.Point(131, 140)
        Me.NumTxt.Maximum = New Decimal(New Integer() {999999, 0, 0, 0})
        Me.NumTxt.Name = "NumTxt"
        Me.NumTxt.Size = New System.Drawing.Size(103, 20)
        Me.NumTxt.TabIndex = 4
        '
        'FrmDetail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 294)
        Me.FocusControl = Me.TxtValue
        Me.Name = "FrmDetail"
        Me.Text = "Line Item Detail"
        Me.Pan.ResumeLayout(False)
        CType(Me.BS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TxtValue As System.Windows.Forms.TextBox
    Friend WithEvents DGLI As System.Windows.Forms.DataGrid
    Friend WithEvents LblItem As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MuAdd As System.Windows.Forms.MenuItem
    Friend WithEvents MuRemove As System.Windows.Forms.MenuItem
    Friend WithEvents MuDone As System.Windows.Forms.MenuItem
    Friend WithEvents BS As System.Windows.Forms.BindingSource
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents DGCValue As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents DGCCnt As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents MULIType As System.Windows.Forms.MenuItem
    Friend WithEvents MuLINone As System.Windows.Forms.MenuItem
    Friend WithEvents MuLISer As System.Windows.Forms.MenuItem
    Friend WithEvents MuLILot As System.Windows.Forms.MenuItem
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents NumTxt As Mobile_Verification.NumericTextBox
End Class
