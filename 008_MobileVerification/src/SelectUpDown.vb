''' <summary>
''' Numeric up-down whose arrow keys step the value, and at a limit raise Move events instead. Typed
''' digits are appended to the value, capped at Maximum, and Backspace drops the last digit, raised
''' to Minimum.
''' </summary>
Public Class SelectUpDown
    Inherits System.Windows.Forms.NumericUpDown
    Implements System.ComponentModel.ISupportInitialize

    'for UP/DOWN keys
    Public Event MoveUp(ByVal sender As Object)
    Public Event MoveDown(ByVal sender As Object)
    Public Event MoveLeft(ByVal sender As Object)
    Public Event MoveRight(ByVal sender As Object)

    ' cursor keys move focus beyond limits
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        e.Handled = True
        Select Case e.KeyCode
            Case Windows.Forms.Keys.Up
                ' At or above Maximum the key leaves as MoveUp without changing the value.
                If Me.Value >= Me.Maximum Then
                    RaiseEvent MoveUp(Me)
                Else
                    Try
                        Me.Value += Me.Increment
                    Catch ex As Exception
                        Me.Value = Me.Maximum
                    End Try
                End If
            Case Windows.Forms.Keys.Down
                If Me.Value <= Me.Minimum Then
                    RaiseEvent MoveDown(Me)
                Else
                    Try
                        Me.Value -= Me.Increment
                    Catch ex As Exception
                        Me.Value = Me.Minimum
                    End Try
                End If
            Case Windows.Forms.Keys.Left
                RaiseEvent MoveLeft(Me)
            Case Windows.Forms.Keys.Right
                RaiseEvent MoveRight(Me)
            Case Else
                e.Handled = False
                MyBase.OnKeyDown(e)
        End Select
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Any other character is swallowed, since Handled stays True.
        e.Handled = True
        Select Case e.KeyChar
            Case "0"c To "9"c
                ' Character code minus 48 gives the digit, so '7' (55) gives 7.
                Me.AddNumber(CByte(Asc(e.KeyChar) - 48))
            Case ChrW(Keys.Back)
                Me.Bksp()
        End Select
    End Sub

    Public Sub AddNumber(ByVal n As Byte)
        ' Appends the digit as text, so 12 then 5 gives "125".
        Dim s As String = Me.Value
        s += CStr(n)
        If CInt(s) > Me.Maximum Then
            Me.Value = Me.Maximum
        Else
            Me.Value = CInt(s)
        End If
    End Sub

    Public Sub Bksp()
        ' The leading "0" keeps a single digit from leaving an empty string: 7 becomes "07" and
        ' then "0", while 125 becomes "0125" and then "012", which is 12.
        Dim s As String = "0" + CStr(Me.Value)
        s = s.Substring(0, s.Length - 1)
        If CInt(s) < Me.Minimum Then
            Me.Value = Me.Minimum
        Else
            Me.Value = CInt(s)
        End If
    End Sub

#Region "ISupportInitialize"
    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        ' Do nothing
    End Sub
    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        ' Do nothing
    End Sub
#End Region

End Class
