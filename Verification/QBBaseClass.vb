Imports Verification

Namespace QBAccountBase

    ''' <summary>
    ''' What a verification program is: its captions, its queries against QuickBooks, and the small
    ''' progress window (Show, Text, Hide) that it writes to while they run. The main window starts
    ''' the part's Protected members through the Public entry points below.
    ''' </summary>
    Partial Public MustInherit Class QBBaseClass
        Inherits AccountBaseClass

        ''' <summary>The open QuickBooks session.</summary>
        Protected Friend Sess As QBSessionManager

        Private ReadOnly m_label As New Label
        Private m_helpKeys As Dictionary(Of String, String)

        Protected Sub New()
            m_label.Dock = DockStyle.Fill
            m_label.TextAlign = ContentAlignment.MiddleCenter
            Controls.Add(m_label)
            FormBorderStyle = FormBorderStyle.FixedDialog
            ControlBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterScreen
            ClientSize = New Size(360, 110)
            TopMost = True
        End Sub

        ''' <summary>
        ''' Set: the progress text, which may hold several lines, shown in the window. The caption
        ''' (what Text reads) stays the program's name.
        ''' </summary>
        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                If m_label Is Nothing Then Exit Property
                MyBase.Text = ProgramName
                m_label.Text = value
                If Visible Then Update()
            End Set
        End Property

#Region " What each part gives "
        Public MustOverride ReadOnly Property TxnType() As Integer
        Public MustOverride ReadOnly Property TxnLong() As String
        Public MustOverride ReadOnly Property TxnShort() As String
        Public MustOverride ReadOnly Property [Date]() As String
        Public MustOverride ReadOnly Property Entity() As String
        Public MustOverride ReadOnly Property Address1() As String
        Public MustOverride ReadOnly Property Address2() As String
        Public MustOverride ReadOnly Property CompletedInFull() As String
        Public MustOverride ReadOnly Property Completed() As String
        Public MustOverride ReadOnly Property ShowClosed() As Boolean
        ''' <summary>The number of the transaction type that QuickBooks shows the transaction as.</summary>
        Public MustOverride ReadOnly Property TxnPopupType() As String
        Protected MustOverride Sub QueryTxns(ByVal FromDate As Date, ByVal ToDate As Date, ByRef QBD As QBData)
        Protected MustOverride Sub QueryTxns(ByVal FromRefN As String, ByVal ToRefN As String, ByRef QBD As QBData)
        Protected MustOverride Sub UpdateLineItemDetails(ByRef qbd As QBData, ByVal Rows() As QBData.LineDetailDataRow)
        Protected MustOverride ReadOnly Property HelpDataFile() As Stream
        Protected MustOverride ReadOnly Property HelpFileName() As String

        Public Overridable ReadOnly Property HasPackingSlip() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overridable ReadOnly Property HasPON() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable Function IsCreateNewTxn(ByVal major As Byte, ByVal minor As Byte) As Boolean
            Return False
        End Function

        Public Overridable ReadOnly Property NewTxnName() As String
            Get
                Return String.Empty
            End Get
        End Property

        Protected Overridable Sub CreateNewTxn(ByRef QBD As QBData)
        End Sub

        ''' <summary>
        ''' Adds the print menus. A part that adds none of its own gets the pick lists, and the
        ''' packing slip where it has one.
        ''' </summary>
        Public Overridable Sub SetUpPrintMenus(ByRef Menu As ToolStripMenuItem, ByVal Handler As EventHandler)
            If Menu.DropDownItems.Count > 0 Then Exit Sub
            AddMenu(Menu, "All Pick Lists", Handler, MenuModeType.PickList)
            AddMenu(Menu, "Pick List", Handler, MenuModeType.PickList)
            If HasPackingSlip Then AddMenu(Menu, "Packing Slip", Handler, MenuModeType.PackList)
        End Sub
#End Region

#Region " Entry points for the main window "
        ''' <summary>Adds the transactions modified in the date range to QBD.</summary>
        Public Sub GetTxns(ByVal FromDate As Date, ByVal ToDate As Date, ByVal QBD As QBData)
            QueryTxns(FromDate, ToDate, QBD)
        End Sub

        ''' <summary>Adds the transactions with ref numbers in the range, the one given, or all.</summary>
        Public Sub GetTxns(ByVal FromRefN As String, ByVal ToRefN As String, ByVal QBD As QBData)
            QueryTxns(FromRefN, ToRefN, QBD)
        End Sub

        Public Sub UpdateDetails(ByVal QBD As QBData, ByVal Rows() As QBData.LineDetailDataRow)
            UpdateLineItemDetails(QBD, Rows)
        End Sub

        Public Sub PostNewTxns(ByVal QBD As QBData)
            CreateNewTxn(QBD)
        End Sub

        ''' <summary>The help topic that the part's VerificationHelpKeys.txt gives for key ("key TAB topic" lines).</summary>
        Public Function HelpTopic(ByVal key As String) As String
            If m_helpKeys Is Nothing Then
                m_helpKeys = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                Using r As New StreamReader(HelpDataFile)
                    Do While r.Peek >= 0
                        Dim f() As String = r.ReadLine.Split(ControlChars.Tab)
                        If f.Length >= 2 Then m_helpKeys(f(0).Trim) = f(1).Trim
                    Loop
                End Using
            End If
            If m_helpKeys.ContainsKey(key) Then Return m_helpKeys(key)
            Return String.Empty
        End Function

        ''' <summary>The help file, beside the program.</summary>
        Public ReadOnly Property HelpFile() As String
            Get
                Return Path.Combine(Globals.AppPath, HelpFileName)
            End Get
        End Property

        Public Sub ShowHelp(ByVal parent As Control, ByVal key As String)
            Help.ShowHelp(parent, HelpFile, HelpNavigator.Topic, HelpTopic(key))
        End Sub
#End Region

#Region " Helpers for the parts "
        ''' <summary>Reads a setting of this program; default is given as text or as a Boolean.</summary>
        Public Function GetProgKeyStr(ByVal key As String, ByVal [default] As Object, ByVal section As String) As String
            Return GetSetting(ProgramName, section, key, CStr([default]))
        End Function

        Public Sub SaveProgKeyStr(ByVal key As String, ByVal value As String, ByVal section As String)
            SaveSetting(ProgramName, section, key, value)
        End Sub

        ''' <summary>Pads the all-digit values of the column with zeros to one width, so they sort as numbers.</summary>
        Public Sub ZeroPad(ByVal qbd As QBData, ByVal table As String, ByVal column As String)
            Dim t As DataTable = qbd.Tables(table)
            Dim width As Integer = 0
            For Each r As DataRow In t.Rows
                If r.RowState <> DataRowState.Deleted AndAlso IsDigits(r(column)) Then width = Math.Max(width, CStr(r(column)).Length)
            Next
            For Each r As DataRow In t.Rows
                If r.RowState <> DataRowState.Deleted AndAlso IsDigits(r(column)) Then r(column) = CStr(r(column)).PadLeft(width, "0"c)
            Next
        End Sub

        Private Shared Function IsDigits(ByVal v As Object) As Boolean
            Dim s As String = TryCast(v, String)
            If String.IsNullOrEmpty(s) Then Return False
            For Each c As Char In s
                If Not Char.IsDigit(c) Then Return False
            Next
            Return True
        End Function

        Public Function FixFloat(ByVal value As Double) As Double
            Return Math.Round(value, 6)
        End Function

        ''' <summary>Adds a print menu item that calls Handler; its Tag holds the layout.</summary>
        Public Sub AddMenu(ByVal Menu As ToolStripMenuItem, ByVal Caption As String, ByVal Handler As EventHandler, ByVal Mode As MenuModeType)
            Dim mi As New ToolStripMenuItem(Caption, Nothing, Handler)
            mi.Tag = Mode
            Menu.DropDownItems.Add(mi)
        End Sub

        ''' <summary>
        ''' Records a count of Qty (a negative one takes a count back) of the item on the
        ''' transaction, n times, as an Update row that is not selected for posting.
        ''' </summary>
        Public Sub AddScanDataLine(ByVal qbd As QBData, ByVal TxnID As String, ByVal ItemName As String, ByVal Qty As Double, Optional ByVal n As Integer = 1)
            Dim u As QBData.UpdateRow = CType(qbd.Update.NewRow, QBData.UpdateRow)
            u.TxnID = TxnID
            u._Item = ItemName
            u.Qty = Qty * n
            For Each t As QBData.TransactionRow In qbd.Transaction.Select("TxnID = '" & TxnID.Replace("'", "''") & "'")
                u.RefN = t.RefN
                If Not t.IsNull("Name") Then u.Entity = t.Name
            Next
            qbd.Update.Rows.Add(u)
        End Sub

        Public Function GetItemSerial(ByVal qbd As QBData, ByVal ItemName As String) As Boolean
            Dim r As QBData.ItemListRow = qbd.ItemList.FindByName(ItemName)
            Return r IsNot Nothing AndAlso Not r.IsNull("Serial") AndAlso CBool(r("Serial"))
        End Function

        Public Function GetItemLot(ByVal qbd As QBData, ByVal ItemName As String) As Boolean
            Dim r As QBData.ItemListRow = qbd.ItemList.FindByName(ItemName)
            Return r IsNot Nothing AndAlso Not r.IsNull("Lot") AndAlso CBool(r("Lot"))
        End Function
#End Region

    End Class

End Namespace
