''' <summary>
''' Check box that shows system highlight colors while focused and keeps the caller's colors in its
''' own fields, which are put back on focus loss. Enter toggles Checked, arrow keys raise Move
''' events, and other keys go to the base.
''' </summary>
Public Class SelectCheckBox

    Private m_forecolor As System.Drawing.Color
    Private m_backcolor As System.Drawing.Color
    Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Returns the stored color, not the highlight on screen, or the base color until one is
    ''' stored. Setting it while focused is kept for later and does not clear the highlight.
    ''' </summary>
    Public Overrides Property ForeColor() As System.Drawing.Color
        Get
            If Me.m_forecolor.IsEmpty Then Return MyBase.ForeColor
            Return Me.m_forecolor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.m_forecolor = Value
            ' While focused only the field changes, so the highlight stays and OnLostFocus applies
            ' the new color later.
            If Not Me.Focused Then
                MyBase.ForeColor = Value
            End If
        End Set
    End Property
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            If Me.m_backcolor.IsEmpty Then Return MyBase.BackColor
            Return Me.m_backcolor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.m_backcolor = Value
            If Not Me.Focused Then
                MyBase.BackColor = Value
            End If
        End Set
    End Property

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)
        ' Writes the base directly so the fields keep the caller's colors.
        MyBase.ForeColor = SystemColors.HighlightText
        MyBase.BackColor = SystemColors.Highlight
    End Sub
    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        MyBase.OnLostFocus(e)
        ' Puts back the stored fields, which stay Color.Empty until a color is set through the
        ' properties.
        MyBase.ForeColor = Me.m_forecolor
        MyBase.BackColor = Me.m_backcolor
    End Sub

    'handle scroll bar events
    Public Event MoveUp(ByVal sender As Object)
    Public Event MoveDown(ByVal sender As Object)
    Public Event MoveLeft(ByVal sender As Object)
    Public Event MoveRight(ByVal sender As Object)

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Marked handled first; only unmatched keys reach the base.
        e.Handled = True
        Select Case e.KeyCode
            Case Windows.Forms.Keys.Enter
                ' Enter toggles Checked directly, and the key never reaches the base.
                Me.Checked = Not Me.Checked
            Case Windows.Forms.Keys.Up
                RaiseEvent MoveUp(Me)
            Case Windows.Forms.Keys.Down
                RaiseEvent MoveDown(Me)
            Case Windows.Forms.Keys.Left
                RaiseEvent MoveLeft(Me)
            Case Windows.Forms.Keys.Right
                RaiseEvent MoveRight(Me)
            Case Else
                e.Handled = False
                MyBase.OnKeyDown(e)
        End Select
    End Sub

End Class
