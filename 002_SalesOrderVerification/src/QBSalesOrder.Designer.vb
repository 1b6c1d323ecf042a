Partial Class QBSalesOrder

    Private Sub InitializeComponent()
        Me.Name = "QBSaleOrder"
    End Sub

End Class
