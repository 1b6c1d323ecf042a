Imports Verification

Namespace QBAccountBase

    ''' <summary>The rest of QBBaseClass: what it asks QuickBooks.</summary>
    Partial Public MustInherit Class QBBaseClass

        ''' <summary>
        ''' Opens the session with QuickBooks and fills QBFileInfo, ItemList, UOM and
        ''' DiscountItems. False (after telling the user) when QuickBooks can't be reached.
        ''' </summary>
        Public Function OpenCompany(ByVal qbd As QBData) As Boolean
            ' Connection and session are opened in one Try, so a failure at either step is shown
            ' to the user and returns False before the progress window appears.
            Try
                Sess = New QBSessionManager
                Sess.OpenConnection2("", ProgramName, ENConnectionType.ctLocalQBD)
                ' omDontCare lets the session use the company file whether QuickBooks has it open
                ' in single-user or multi-user mode.
                Sess.BeginSession("", ENOpenMode.omDontCare)
            Catch ex As Exception
                MsgBox("Could not open QuickBooks:" & vbCrLf & ex.Message, MsgBoxStyle.Critical, ProgramName)
                Return False
            End Try
            ' The progress window stays up across all four queries. Ask hides it before showing an
            ' error, so the message box is not left under this topmost window.
            Show()
            Text = "Reading the Company File"
            ' GetFileInfo must run first: NewRequest, used by the three later queries, reads the
            ' country and qbXML version from the QBFileInfo row that GetFileInfo writes. When it
            ' fails, the later queries are skipped.
            Dim ok As Boolean = GetFileInfo(qbd)
            If ok Then
                ' Failures in these three queries are only reported by Ask and do not change the
                ' result, so the company can open with empty item, unit or discount tables.
                GetItems(qbd)
                GetUnits(qbd)
                GetDiscountItems(qbd)
            End If
            Hide()
            Return ok
        End Function

        Public Sub CloseCompany()
            ' Sess stays Nothing until OpenCompany has run, so closing before opening does
            ' nothing.
            If Sess Is Nothing Then Exit Sub
            ' The session is ended before the connection is closed, the order the session manager
            ' needs.
            Sess.EndSession()
            Sess.CloseConnection()
        End Sub

        ''' <summary>Sends one request and returns its response; statuses other than 0 and 1 are told to the user.</summary>
        Private Function Ask(ByVal req As IMsgSetRequest, ByVal what As String) As IResponse
            ' Each request built in this class carries a single query, so only the first response
            ' in the list is read.
            Dim r As IResponse = Sess.DoRequests(req).ResponseList.GetAt(0)
            ' Status 1, which QuickBooks gives when a query matches nothing, is not reported.
            ' Callers still treat it as no data, because they test for StatusCode 0.
            If r.StatusCode <> 0 AndAlso r.StatusCode <> 1 Then
                Hide()
                MsgBox("Error " & what & ":" & vbCrLf & r.StatusMessage, MsgBoxStyle.Critical, ProgramName)
            End If
            Return r
        End Function

        Private Function NewRequest(ByVal qbd As QBData) As IMsgSetRequest
            ' Any call before GetFileInfo has added the QBFileInfo row fails on index 0.
            Return Sess.CreateMsgSetRequest(qbd.QBFileInfo(0).Country, qbd.QBFileInfo(0).XmlMajor, qbd.QBFileInfo(0).XmlMinor)
        End Function

        ''' <summary>The company's country and the highest qbXML version it takes.</summary>
        Private Function GetFileInfo(ByVal qbd As QBData) As Boolean
            ' The company's country and version are not known yet, so this single query is built
            ' for US and qbXML 1.0.
            Dim req As IMsgSetRequest = Sess.CreateMsgSetRequest("US", 1, 0)
            req.AppendHostQueryRq()
            Dim r As IResponse = Ask(req, "Reading the Company File")
            If r.StatusCode <> 0 Then Return False
            Dim h As IHostRet = CType(r.Detail, IHostRet)
            ' The table is cleared first so that a repeated open leaves exactly one row, the one
            ' NewRequest reads.
            qbd.QBFileInfo.Clear()
            Dim info As QBData.QBFileInfoRow = CType(qbd.QBFileInfo.NewRow, QBData.QBFileInfoRow)
            info.Country = If(h.Country Is Nothing, "US", h.Country.GetValue)
            info.XmlMajor = 1
            info.XmlMinor = 0
            If h.SupportedQBXMLVersionList IsNot Nothing Then
                ' Versions are compared as System.Version values, not as text. For example, "2.1"
                ' and then "13.0" move the maximum from 1.0 to 2.1 and then to 13.0, because 13 >
                ' 2.
                For i As Integer = 0 To h.SupportedQBXMLVersionList.Count - 1
                    Dim v As Version = New Version(h.SupportedQBXMLVersionList.GetAt(i))
                    If v > New Version(info.XmlMajor, info.XmlMinor) Then
                        info.XmlMajor = CShort(v.Major)
                        info.XmlMinor = CShort(v.Minor)
                    End If
                Next
            End If
            qbd.QBFileInfo.Rows.Add(info)
            Return True
        End Function

        ''' <summary>
        ''' Every item with its kind, unit set, and serial or lot tracking (the item's custom fields
        ''' "Serial" and "Lot" set to Y, Yes or True). Services, charges, discounts and sales taxes
        ''' are "Non-Scannable".
        ''' </summary>
        Private Sub GetItems(ByVal qbd As QBData)
            Dim req As IMsgSetRequest = NewRequest(qbd)
            ' OwnerID "0" makes QuickBooks return the public custom fields with each item, which
            ' the Serial and Lot checks below read.
            req.AppendItemQueryRq().OwnerIDList.Add("0")
            Dim r As IResponse = Ask(req, "Getting Items")
            If r.StatusCode <> 0 Then Exit Sub
            Dim list As IORItemRetList = CType(r.Detail, IORItemRetList)
            For i As Integer = 0 To list.Count - 1
                Dim o As IORItemRet = list.GetAt(i)
                Dim item As QBItemRet = Nothing
                ' Services, other charges, discounts and sales-tax items keep the default
                ' "Non-Scannable". Any other kind leaves item Nothing and is skipped below.
                Dim type As String = "Non-Scannable"
                If o.ItemInventoryRet IsNot Nothing Then
                    item = o.ItemInventoryRet : type = "Inventory"
                ElseIf o.ItemInventoryAssemblyRet IsNot Nothing Then
                    item = o.ItemInventoryAssemblyRet : type = "Assembly"
                ElseIf o.ItemNonInventoryRet IsNot Nothing Then
                    item = o.ItemNonInventoryRet : type = "NonInventory"
                ElseIf o.ItemGroupRet IsNot Nothing Then
                    item = o.ItemGroupRet : type = "Group"
                ElseIf o.ItemServiceRet IsNot Nothing Then
                    item = o.ItemServiceRet
                ElseIf o.ItemOtherChargeRet IsNot Nothing Then
                    item = o.ItemOtherChargeRet
                ElseIf o.ItemDiscountRet IsNot Nothing Then
                    item = o.ItemDiscountRet
                Else
                    item = o.ItemSalesTaxRet
                End If
                If item Is Nothing OrElse item.FullName Is Nothing Then Continue For
                Dim row As QBData.ItemListRow = CType(qbd.ItemList.NewRow, QBData.ItemListRow)
                row.Name = item.FullName.GetValue
                row.Type = type
                ' Items without a unit set leave UOM unset.
                If item.UnitOfMeasureSetRef IsNot Nothing AndAlso item.UnitOfMeasureSetRef.FullName IsNot Nothing Then row.UOM = item.UnitOfMeasureSetRef.FullName.GetValue
                ' A missing field gives "", which IsYes turns into False. Passing Nothing as
                ' OwnerID accepts the field from any owner.
                row("Serial") = IsYes(GetCustomField(item.DataExtRetList, "Serial", Nothing))
                row("Lot") = IsYes(GetCustomField(item.DataExtRetList, "Lot", Nothing))
                ' When two items share a full name, only the first one read is kept.
                If qbd.ItemList.FindByName(row.Name) Is Nothing Then qbd.ItemList.Rows.Add(row)
            Next
        End Sub

        Private Shared Function IsYes(ByVal s As String) As Boolean
            ' Trimming and upper-casing make " yes " and "True" count as True, while "1" or "N"
            ' give False.
            Select Case s.Trim.ToUpperInvariant
                Case "Y", "YES", "TRUE" : Return True
            End Select
            Return False
        End Function

        ''' <summary>Each unit of each unit set, keyed by the set's name and the unit's name.</summary>
        Private Sub GetUnits(ByVal qbd As QBData)
            Dim req As IMsgSetRequest = NewRequest(qbd)
            req.AppendUnitOfMeasureSetQueryRq()
            Dim r As IResponse = Ask(req, "Getting Units of Measure")
            If r.StatusCode <> 0 Then Exit Sub
            Dim list As IUnitOfMeasureSetRetList = CType(r.Detail, IUnitOfMeasureSetRetList)
            For i As Integer = 0 To list.Count - 1
                Dim s As IUnitOfMeasureSetRet = list.GetAt(i)
                ' The base unit gets ratio 1. A related unit gets its ConversionRatio, or 1 when
                ' QuickBooks sends none.
                If s.BaseUnit IsNot Nothing Then AddUnit(qbd, s.Name.GetValue, s.BaseUnit.Name, s.BaseUnit.Abbreviation, 1)
                If s.RelatedUnitList Is Nothing Then Continue For
                For j As Integer = 0 To s.RelatedUnitList.Count - 1
                    With s.RelatedUnitList.GetAt(j)
                        AddUnit(qbd, s.Name.GetValue, .Name, .Abbreviation, If(.ConversionRatio Is Nothing, 1, .ConversionRatio.GetValue))
                    End With
                Next
            Next
        End Sub

        Private Shared Sub AddUnit(ByVal qbd As QBData, ByVal setName As String, ByVal name As IQBStringType, ByVal abbreviation As IQBStringType, ByVal ratio As Double)
            ' A unit without a name is skipped. An existing set-and-unit pair keeps its first row,
            ' so a related unit named like the base unit keeps ratio 1.
            If name Is Nothing OrElse qbd.UOM.FindByListIDUnitName(setName, name.GetValue) IsNot Nothing Then Exit Sub
            Dim u As QBData.UOMRow = CType(qbd.UOM.NewRow, QBData.UOMRow)
            ' The ListID column holds the set's name, not a QuickBooks ListID, and
            ' FindByListIDUnitName above searches on it.
            u("ListID") = setName
            u("UnitName") = name.GetValue
            ' Without an abbreviation, the unit's name is used in its place.
            u.Abbreviation = If(abbreviation Is Nothing, name.GetValue, abbreviation.GetValue)
            u.Ratio = ratio
            qbd.UOM.Rows.Add(u)
        End Sub

        Private Sub GetDiscountItems(ByVal qbd As QBData)
            Dim req As IMsgSetRequest = NewRequest(qbd)
            req.AppendItemDiscountQueryRq()
            Dim r As IResponse = Ask(req, "Getting Discount Items")
            If r.StatusCode <> 0 Then Exit Sub
            Dim list As IItemDiscountRetList = CType(r.Detail, IItemDiscountRetList)
            For i As Integer = 0 To list.Count - 1
                Dim name As String = list.GetAt(i).FullName.GetValue
                ' A discount name already in the table is not added again.
                If qbd.DiscountItems.FindByName(name) Is Nothing Then qbd.DiscountItems.Rows.Add(name)
            Next
        End Sub

        ''' <summary>Asks QuickBooks to show the transaction (as the TxnPopupType type).</summary>
        Public Sub ShowInQuickBooks(ByVal TxnID As String, ByVal qbd As QBData)
            Dim req As IMsgSetRequest = NewRequest(qbd)
            With req.AppendTxnDisplayModRq()
                ' TxnPopupType is text, so CInt turns it into the enum's number. A value that is
                ' not a number makes CInt throw.
                .TxnDisplayModTxnType.SetValue(CType(CInt(TxnPopupType), ENTxnDisplayModTxnType))
                .TxnID.SetValue(TxnID)
            End With
            ' The response is not used further. A failed display is only reported to the user by
            ' Ask.
            Ask(req, "Showing the " & TxnLong)
        End Sub

        ''' <summary>Adds a to-do with the text to QuickBooks' reminders.</summary>
        Public Sub SendToDo(ByVal text As String, ByVal qbd As QBData)
            Dim req As IMsgSetRequest = NewRequest(qbd)
            req.AppendToDoAddRq().Notes.SetValue(text)
            Ask(req, "Adding a To Do")
        End Sub

        ''' <summary>Writes the address, one line per part that it has, into Address1 (isAddr1) or Address2.</summary>
        Public Sub SetAddress(ByVal isAddr1 As Boolean, ByVal row As QBData.TransactionRow, ByVal addr As IAddress, ByVal country As String)
            ' When there is no address, the target column keeps its current value.
            If addr Is Nothing Then Exit Sub
            Dim lines As New List(Of String)
            ' Street lines are kept in order, and missing ones are skipped without leaving blank
            ' lines.
            For Each v As IQBStringType In New IQBStringType() {addr.Addr1, addr.Addr2, addr.Addr3, addr.Addr4, addr.Addr5}
                If v IsNot Nothing Then lines.Add(v.GetValue)
            Next
            Dim parts As New List(Of String)
            For Each v As IQBStringType In New IQBStringType() {addr.City, addr.State, addr.PostalCode}
                If v IsNot Nothing Then parts.Add(v.GetValue)
            Next
            Dim city As String = String.Join(" ", parts.ToArray)
            ' Example: City "Springfield", State "IL" and PostalCode "62701" join to "Springfield
            ' IL 62701". A comma is inserted at index 11, the city's length, giving "Springfield,
            ' IL 62701". A city alone gets no comma.
            If addr.City IsNot Nothing AndAlso (addr.State IsNot Nothing OrElse addr.PostalCode IsNot Nothing) Then city = city.Insert(addr.City.GetValue.Length, ",")
            If city <> String.Empty Then lines.Add(city)
            ' The country line is added only when it differs, case-sensitively, from the country
            ' passed in.
            If addr.Country IsNot Nothing AndAlso addr.Country.GetValue <> country Then lines.Add(addr.Country.GetValue)
            Dim text As String = String.Join(vbCrLf, lines.ToArray)
            If isAddr1 Then row.Address1 = text Else row.Address2 = text
        End Sub

        ''' <summary>The value of the custom field name in the list, or "" without one.</summary>
        Public Function GetCustomField(ByVal list As IDataExtRetList, ByVal name As String, ByVal OwnerID As String) As String
            If list Is Nothing Then Return String.Empty
            For i As Integer = 0 To list.Count - 1
                Dim d As IDataExtRet = list.GetAt(i)
                ' Names match ignoring case, and the first match wins. A matching entry without a
                ' value is passed over, and the search goes on. OwnerID Nothing accepts any owner.
                If d.DataExtName IsNot Nothing AndAlso String.Equals(d.DataExtName.GetValue, name, StringComparison.OrdinalIgnoreCase) AndAlso
                   (OwnerID Is Nothing OrElse d.OwnerID.GetValue = OwnerID) AndAlso d.DataExtValue IsNot Nothing Then Return d.DataExtValue.GetValue
            Next
            Return String.Empty
        End Function

        ''' <summary>
        ''' The value of the item's custom field FieldName on the line ("" when the setting names no
        ''' field or the line has none).
        ''' </summary>
        Public Function GetItemCustomField(ByVal list As IDataExtRetList, ByVal qbd As QBData, ByVal ItemName As String, ByVal FieldName As String, ByVal LineItemName As String) As String
            ' Only FieldName and list decide the result. The item and line names are not consulted
            ' here.
            If String.IsNullOrEmpty(FieldName) Then Return String.Empty
            Return GetCustomField(list, FieldName, Nothing)
        End Function
    End Class

End Namespace
