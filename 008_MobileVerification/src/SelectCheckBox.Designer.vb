Partial Class SelectCheckBox
    Inherits System.Windows.Forms.CheckBox

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'SelectCheckBox
        '
        Me.ResumeLayout(False)
    End Sub

End Class
