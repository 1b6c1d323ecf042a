Imports QBAccountBase

Partial Class QBInvoice
    Inherits QBBaseClass

    Private Sub InitializeComponent()
        Me.Name = "QBInvoice"
    End Sub

End Class
