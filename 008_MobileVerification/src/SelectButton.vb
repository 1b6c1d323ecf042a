''' <summary>
''' Paints a framed button entirely in OnPaint and turns keys into clicks and navigation events. The
''' focus handlers swap in white-on-black colors, saving the old ones in the two color fields for
''' OnLostFocus to restore. DrawFrame shrinks the rectangle it receives by one pixel per ring
''' through InnerRec, and OnPaint fills whatever remains. OnClick sets m_pressed around the base
''' click so the frame repaints sunken.
''' </summary>
Public Class SelectButton

    Private oldForeColor As System.Drawing.Color
    Private oldBackColor As System.Drawing.Color
    Private m_pressed As Boolean
    ''' <summary>
    ''' Shared by all instances and checked at each focus change; turning it off while a button is
    ''' focused skips the restore and leaves white-on-black.
    ''' </summary>
    Public Shared Highlight As Boolean = True
    Public Shared Draw3D As Boolean = True
    Sub New()
        MyBase.New()
        ' Nothing here is Color.Empty; OnLostFocus restores a color only when OnGotFocus has saved
        ' one.
        oldForeColor = Nothing
        oldBackColor = Nothing
        m_pressed = False
        Me.InitializeComponent()
    End Sub


    ''' <summary>
    ''' Left empty so nothing is erased first; OnPaint covers the whole client area with the frame
    ''' rings and the fill.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub

    'handle reverse video "focus" stuff
    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        MyBase.OnGotFocus(e)
        If Highlight Then
            oldForeColor = Me.ForeColor
            oldBackColor = Me.BackColor
            Me.ForeColor = Drawing.Color.White
            Me.BackColor = Drawing.Color.Black
            Me.Invalidate()
        End If
    End Sub
    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        MyBase.OnLostFocus(e)
        If Highlight Then
            If oldForeColor <> Nothing Then
                Me.ForeColor = oldForeColor
                oldForeColor = Nothing
            End If
            If oldBackColor <> Nothing Then
                Me.BackColor = oldBackColor
                oldBackColor = Nothing
            End If
            Me.Invalidate()
        End If
    End Sub


    'draw 3D frame (or whatever)
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim backbrush As System.Drawing.Brush = New System.Drawing.SolidBrush(Me.BackColor)
        Dim fg As System.Drawing.Brush
        Dim format As System.Drawing.StringFormat = New System.Drawing.StringFormat
        ' One pixel smaller because DrawRectangle outlines Width+1 by Height+1 pixels; a 100x30
        ' client gives 0,0,99,29.
        Dim rec As System.Drawing.Rectangle = New System.Drawing.Rectangle(Me.ClientRectangle.X, Me.ClientRectangle.Y, Me.ClientRectangle.Width - 1, Me.ClientRectangle.Height - 1)
        ' Matches what DrawFrame leaves when Draw3D is on, so for 100x30 the text box is
        ' 4,4,91,21.
        Dim rec2 As System.Drawing.RectangleF = New System.Drawing.RectangleF(Me.ClientRectangle.X + 4, Me.ClientRectangle.Y + 4, Me.ClientRectangle.Width - 9, Me.ClientRectangle.Height - 9)

        format.Alignment = Drawing.StringAlignment.Center
        format.LineAlignment = Drawing.StringAlignment.Center

        If Me.Enabled Then
            fg = New System.Drawing.SolidBrush(Me.ForeColor)
        Else
            fg = New System.Drawing.SolidBrush(Drawing.SystemColors.GrayText)
        End If

        Me.DrawFrame(e.Graphics, rec)
        ' rec now holds DrawFrame's shrunk value, which is 2,2,95,25 for 100x30 without Draw3D, so
        ' the +1 fills exactly the inside of the innermost ring.
        e.Graphics.FillRectangle(backbrush, rec.X, rec.Y, rec.Width + 1, rec.Height + 1)
        e.Graphics.DrawString(Me.Text, Me.Font, fg, rec2, format)

        backbrush.Dispose()
        fg.Dispose()
        format.Dispose()
    End Sub

    ''' <summary>
    ''' r is ByRef and ends one pixel inside the last ring drawn, and OnPaint uses that final value
    ''' as its fill area.
    ''' </summary>
    Private Sub DrawFrame(ByVal g As System.Drawing.Graphics, ByRef r As System.Drawing.Rectangle)
        Dim p As Drawing.Pen
        If Me.Enabled Then
            p = New Drawing.Pen(Drawing.SystemColors.ControlText)
        Else
            p = New Drawing.Pen(Drawing.SystemColors.GrayText)
        End If

        g.DrawRectangle(p, r)

        p.Dispose()

        If Draw3D Then
            Me.InnerRec(r)
            Dim bottom As Drawing.Pen
            ' Pressed swaps the light and dark pens, so the top-left edges turn dark and the frame
            ' looks sunken.
            If Me.m_pressed Then
                bottom = New Drawing.Pen(Drawing.SystemColors.ControlLight)
                p = New Drawing.Pen(Drawing.SystemColors.ControlDarkDark)
            Else
                p = New Drawing.Pen(Drawing.SystemColors.ControlLight)
                bottom = New Drawing.Pen(Drawing.SystemColors.ControlDarkDark)
            End If
            Me.DrawFrame3D(g, r, p, bottom)
            p.Dispose()
            bottom.Dispose()
            Me.InnerRec(r)
            If Me.m_pressed Then
                bottom = New Drawing.Pen(Drawing.SystemColors.ControlLightLight)
                p = New Drawing.Pen(Drawing.SystemColors.ControlDark)
            Else
                p = New Drawing.Pen(Drawing.SystemColors.ControlLightLight)
                bottom = New Drawing.Pen(Drawing.SystemColors.ControlDark)
            End If
            Me.DrawFrame3D(g, r, p, bottom)
            p.Dispose()
            bottom.Dispose()
        End If

        Me.InnerRec(r)
        p = New Drawing.Pen(Drawing.SystemColors.Control)
        g.DrawRectangle(p, r)
        p.Dispose()

        Me.InnerRec(r)
    End Sub
    Private Sub InnerRec(ByRef rec As Drawing.Rectangle)
        rec.X = rec.X + 1
        rec.Y = rec.Y + 1
        rec.Width = rec.Width - 2
        rec.Height = rec.Height - 2
    End Sub
    ''' <summary>
    ''' The top pen draws the top and left edges, and the bottom pen draws the right and bottom
    ''' edges.
    ''' </summary>
    Private Sub DrawFrame3D(ByVal g As System.Drawing.Graphics, ByVal r As System.Drawing.Rectangle, ByVal top As System.Drawing.Pen, ByVal bottom As System.Drawing.Pen)
        Dim r_x As Integer = r.X + r.Width
        Dim r_y As Integer = r.Y + r.Height
        g.DrawLine(top, r.X, r.Y, r_x, r.Y)
        g.DrawLine(top, r.X, r.Y, r.X, r_y)
        g.DrawLine(bottom, r_x, r.Y, r_x, r_y)
        g.DrawLine(bottom, r.X, r_y, r_x, r_y)
    End Sub

    'use keys to generate Click event and MoveUp, MoveDown, MoveLeft
    'and MoveRight events
    Public Event MoveUp(ByVal sender As Object)
    Public Event MoveDown(ByVal sender As Object)
    Public Event MoveLeft(ByVal sender As Object)
    Public Event MoveRight(ByVal sender As Object)

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Marked handled up front; only keys outside the cases below are reset and passed to the
        ' base.
        e.Handled = True
        Select Case e.KeyCode
            Case Windows.Forms.Keys.Enter
                Me.OnClick(e)
            Case Windows.Forms.Keys.Up
                ' Only raises the event; moving focus is left to its handlers.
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

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        Me.m_pressed = True
        ' Refresh paints at once so the sunken frame shows while Click handlers run; the
        ' Invalidate afterwards only queues the raised redraw.
        Me.Refresh()
        MyBase.OnClick(e)
        Me.m_pressed = False
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        MyBase.OnEnabledChanged(e)
        Me.Refresh()
    End Sub

End Class
