''' <summary>
''' Lists every row of the TRANS table, sorted by REFN, shows each row's reference and status, and
''' lets the user tick rows and pass on the file names of the ticked rows. Init reads a read-only
''' flag from its parameter, shows or hides the check boxes and the send button to match, then calls
''' LoadList. LoadList wraps each row in a ChooseListViewItem, which keeps the row so File and
''' Status always read from it. The menu handlers tick or untick items by status. Back returns to
''' the main form with nothing, while Send passes the list of ticked file names on to the IO form.
''' </summary>
Public Class FrmExChoose
    Inherits MForm

    Class ChooseListViewItem
        Inherits ListViewItem

        Dim m_r As ScanData.TRANSRow

        Sub New(ByVal r As ScanData.TRANSRow, ByVal ro As Boolean)
            ' The item's column texts are REFN first and STATUS second.
            MyBase.New(New String() {r.REFN, r.STATUS})
            m_r = r
            ' Ticks are preset only in edit mode, where the check boxes show, for rows whose
            ' status is Completed or "Over". In read-only mode no row is ticked.
            If Not ro Then
                Select Case (r.STATUS)
                    Case Base.This.Completed, "Over"
                        Me.Checked = True
                    Case Else
                        Me.Checked = False
                End Select
            End If
        End Sub

        Public ReadOnly Property File() As String
            Get
                Return m_r.FILENAME
            End Get
        End Property

        Public ReadOnly Property Status() As String
            Get
                Return m_r.STATUS
            End Get
        End Property
    End Class

    Sub New()
        InitializeComponent()

        ' The caption is used as a format string, so a {0} in it becomes Base.This.Transaction.
        Me.Text = String.Format(Me.Text, Base.This.Transaction)
    End Sub

    ''' <summary>
    ''' Set by Init before LoadList runs, and passed to every item LoadList creates.
    ''' </summary>
    Dim bReadOnly As Boolean = False

    Private Sub PanLV_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PanLV.Resize
        ' The name column fills the remaining width. For example, a client width of 240 with a
        ' 13-pixel scroll bar and an 80-pixel status column gives 240 - 4 - 13 - 80 = 143.
        LVName.Width = LV.ClientSize.Width - 4 - CtrlHelper.GetVScrollWidth() - LVStatus.Width

    End Sub

    Public Overrides Sub Init(ByVal param As Object)
        MyBase.Init(param)
        ' If the parameter cannot be converted to a Boolean, the exception is swallowed and
        ' bReadOnly keeps its current value.
        Try
            bReadOnly = CBool(param)
        Catch ex As Exception
        End Try
        If bReadOnly Then
            LV.CheckBoxes = False
            Me.BtSend.Visible = False
        Else
            Me.BtSend.Visible = True
            LV.CheckBoxes = True
        End If
        ' Both menu captions show the Completed status text that their handlers compare against.
        Me.MuSelectFilled.Text = Base.This.Completed
        Me.MuUnselectFilled.Text = Base.This.Completed
        ' This must come after bReadOnly is set, because each new item reads the flag to decide
        ' its preset tick.
        LoadList()
    End Sub

    Protected Overrides Sub CleanUp()
        MyBase.CleanUp()
        LV.BeginUpdate()
        LV.Items.Clear()
        LV.EndUpdate()
    End Sub

    Sub LoadList()
        LV.BeginUpdate()
        LV.Items.Clear()

        Dim r As ScanData.TRANSRow

        ' An empty filter selects all rows, and the sort argument orders them by REFN ascending.
        For Each r In Base.Data.TRANS.Select("", "REFN")
            LV.Items.Add(New ChooseListViewItem(r, bReadOnly))
        Next
        LV.EndUpdate()
    End Sub

    Protected Function GetCheckedFiles() As List(Of String)
        Dim ls As New List(Of String)
        Dim item As ChooseListViewItem
        ' Each entry is cast to ChooseListViewItem, which holds because LoadList adds only that
        ' type.
        For Each item In LV.Items
            If item.Checked Then
                ls.Add(item.File)
            End If
        Next
        Return ls
    End Function

    Private Sub BtBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtBack.Click
        Close(FormsType.Main, Nothing)
    End Sub

    Private Sub BtSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtSend.Click
        ' The list is empty when nothing is ticked.
        Close(FormsType.IO, GetCheckedFiles())
    End Sub

    ''' <summary>
    ''' The Select handlers only add ticks and the Unselect handlers only remove them, so ticks on
    ''' items with other statuses are left unchanged.
    ''' </summary>
    Private Sub MuSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuSelectAll.Click
        Dim item As ChooseListViewItem
        For Each item In LV.Items
            item.Checked = True
        Next

    End Sub

    Private Sub MuSelectNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuSelectNone.Click
        Dim item As ChooseListViewItem
        For Each item In LV.Items
            item.Checked = False
        Next
    End Sub

    Private Sub MuSelectOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuSelectOpen.Click
        Dim item As ChooseListViewItem
        For Each item In LV.Items
            If item.Status = "Open" Then item.Checked = True
        Next
    End Sub

    Private Sub MuSelectShort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuSelectShort.Click
        Dim item As ChooseListViewItem
        For Each item In LV.Items
            If item.Status = "Short" Then item.Checked = True
        Next
    End Sub

    Private Sub MuSelectFilled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuSelectFilled.Click
        Dim item As ChooseListViewItem
        For Each item In LV.Items
            If item.Status = Base.This.Completed Then item.Checked = True
        Next
    End Sub

    Private Sub MuSelectOver_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuSelectOver.Click
        Dim item As ChooseListViewItem
        For Each item In LV.Items
            If item.Status = "Over" Then item.Checked = True
        Next
    End Sub

    Private Sub MuUnselectOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuUnselectOpen.Click
        Dim item As ChooseListViewItem
        For Each item In LV.Items
            If item.Status = "Open" Then item.Checked = False
        Next
    End Sub

    Private Sub MuUnselectShort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuUnselectShort.Click
        Dim item As ChooseListViewItem
        For Each item In LV.Items
            If item.Status = "Short" Then item.Checked = False
        Next
    End Sub

    Private Sub MuUnselectFilled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuUnselectFilled.Click
        Dim item As ChooseListViewItem
        For Each item In LV.Items
            If item.Status = Base.This.Completed Then item.Checked = False
        Next
    End Sub

    Private Sub MuUnselectOver_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuUnselectOver.Click
        Dim item As ChooseListViewItem
        For Each item In LV.Items
            If item.Status = "Over" Then item.Checked = False
        Next
    End Sub
End Class
