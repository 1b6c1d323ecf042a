Imports Verification
Imports Purchase_Order_Verification
Imports Sales_Order_Verification

''' <summary>Slips mended in the parts' loads, each shown by what the load gives.</summary>
Public Class SlipTests

    Private Shared Function Rows(ByVal w As MainWindow, ByVal filter As String) As QBData.TxnLineRow()
        Return CType(w.QBD.TxnLine.Select(filter), QBData.TxnLineRow())
    End Function

    ''' <summary>With groups kept whole, a group that a purchase order lists twice is one line (the filter named a column "Txn").</summary>
    <Fact>
    Public Sub APurchaseOrdersGroupListedTwiceIsOneLine()
        Dim part As New QBPurchaseOrder
        Dim w As MainWindow = Open(part)
        Try
            Using Setting(part, "ItemFilters", "Group", "True")
                w.LoadByRefN("30", "")
            End Using
            Dim kit As QBData.TxnLineRow = Rows(w, "Name = 'Kit'").Single
            Assert.Equal(5.0, kit.LineQty)
            Assert.Equal(5.0, CType(w.QBD.Transaction.Rows(0), QBData.TransactionRow).ItemCount)
        Finally
            Close(w)
        End Try
    End Sub

    ''' <summary>
    ''' The same for a sales order, whose groups also counted their quantity in the order's
    ''' items divided by the unit's ratio a second time.
    ''' </summary>
    <Fact>
    Public Sub ASalesOrdersGroupsAreOneLineAndCountOnce()
        Dim part As New QBSalesOrder
        Dim w As MainWindow = Open(part)
        Try
            Using Setting(part, "ItemFilters", "Group", "True")
                w.LoadByRefN("1001", "")
            End Using
            Dim kit As QBData.TxnLineRow = Rows(w, "Name = 'Kit'").Single
            Assert.Equal(3.0, kit.LineQty)
            Assert.Equal("cs", kit.Unit)
            Assert.Equal(8.0, CType(w.QBD.Transaction.Rows(0), QBData.TransactionRow).ItemCount)
        Finally
            Close(w)
        End Try
    End Sub

    ''' <summary>The detail queries asked for elements the orders don't have, so their messages were lost.</summary>
    <Fact>
    Public Sub TheOrdersMessagesAreLoaded()
        Dim w As MainWindow = Open(New QBPurchaseOrder)
        Try
            w.LoadByRefN("7", "")
            Assert.Equal("Call before delivery", CType(w.QBD.Transaction.Rows(0), QBData.TransactionRow).Msg)
        Finally
            Close(w)
        End Try
        w = Open(New QBSalesOrder)
        Try
            w.LoadByRefN("1001", "")
            Using d As New Dialogs
                w.PrintMenu.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = "Packing Slip").PerformClick()
                Assert.Contains(vbLf & "Thank you for your business", d.Seen.Single)
            End Using
        Finally
            Close(w)
        End Try
    End Sub

    ''' <summary>
    ''' A group listed again in a smaller unit is counted in that unit with both quantities (the
    ''' earlier quantity was divided by the new ratio and the new one left out).
    ''' </summary>
    <Fact>
    Public Sub AGroupListedAgainInASmallerUnitAddsBothQuantities()
        Dim co As XElement = SampleCompany()
        co.<PurchaseOrderRet>.Last.<PurchaseOrderLineGroupRet>.First.<UnitOfMeasure>.Value = "Case"
        co.<PurchaseOrderRet>.Last.<PurchaseOrderLineGroupRet>.First.<Quantity>.Value = "24"
        co.<SalesOrderRet>.First.Add(<SalesOrderLineGroupRet><TxnLineID>SG3</TxnLineID><ItemGroupRef><ListID>I4</ListID><FullName>Kit</FullName></ItemGroupRef><Quantity>6</Quantity><UnitOfMeasure>Each</UnitOfMeasure>
                                         <SalesOrderLineRet><TxnLineID>S4</TxnLineID><ItemRef><ListID>I2</ListID><FullName>Bolt</FullName></ItemRef><Quantity>12</Quantity></SalesOrderLineRet></SalesOrderLineGroupRet>)
        Dim part As New QBPurchaseOrder
        Dim w As MainWindow = Open(part, co)
        Try
            Using Setting(part, "ItemFilters", "Group", "True")
                w.LoadByRefN("30", "")
            End Using
            Dim kit As QBData.TxnLineRow = Rows(w, "Name = 'Kit'").Single
            Assert.Equal({"27", "ea"}, {CStr(kit.LineQty), kit.Unit})
        Finally
            Close(w)
        End Try
        Dim so As New QBSalesOrder
        w = Open(so, co)
        Try
            Using Setting(so, "ItemFilters", "Group", "True")
                w.LoadByRefN("1001", "")
            End Using
            Dim kit As QBData.TxnLineRow = Rows(w, "Name = 'Kit'").Single
            Assert.Equal({"42", "ea"}, {CStr(kit.LineQty), kit.Unit})
        Finally
            Close(w)
        End Try
    End Sub
End Class
