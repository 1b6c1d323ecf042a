Partial Class QBPurchaseOrder

    Private Sub InitializeComponent()
        '
        'QBPurchaseOrder
        '
        Me.Name = "QBPurchaseOrder"
    End Sub

End Class
