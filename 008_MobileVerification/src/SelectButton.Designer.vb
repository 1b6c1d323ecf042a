Partial Class SelectButton
    Inherits System.Windows.Forms.Control

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'SelectButton
        '
        Me.BackColor = Drawing.SystemColors.Control
        Me.ResumeLayout(False)
    End Sub

End Class
