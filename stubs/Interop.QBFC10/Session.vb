' Stand-in for QuickBooks' QBFC 10 interop and for QuickBooks itself: the session, message sets, responses and the company file.
Namespace Interop.QBFC10

    ''' <summary>
    ''' The session with "QuickBooks". BeginSession opens the company file named by the
    ''' environment variable QBFC_COMPANY_FILE (or, without it, the file passed in); DoRequests
    ''' answers each request from that file and writes every add back to it at once.
    ''' </summary>
    Public Class QBSessionManager
        Private m_connected As Boolean
        Private m_company As QBCompany

        Public Sub OpenConnection2(ByVal appID As String, ByVal appName As String, ByVal connType As ENConnectionType)
            m_connected = True
        End Sub
        Public Sub BeginSession(ByVal qbFile As String, ByVal openMode As ENOpenMode)
            If Not m_connected Then Throw New COMException("OpenConnection has not been called.")
            Dim path As String = Environment.GetEnvironmentVariable("QBFC_COMPANY_FILE")
            If String.IsNullOrEmpty(path) Then path = qbFile
            If String.IsNullOrEmpty(path) OrElse Not IO.File.Exists(path) Then
                Throw New COMException("Could not open the company file """ & path & """ (set QBFC_COMPANY_FILE).")
            End If
            m_company = New QBCompany(path)
        End Sub
        Public Sub EndSession()
            m_company = Nothing
        End Sub
        Public Sub CloseConnection()
            m_company = Nothing
            m_connected = False
        End Sub
        Public Function CreateMsgSetRequest(ByVal Country As String, ByVal qbXMLMajorVersion As Short, ByVal qbXMLMinorVersion As Short) As IMsgSetRequest
            Return New IMsgSetRequest
        End Function
        ''' <summary>Runs the requests in order; each gets its own response.</summary>
        Public Function DoRequests(ByVal request As IMsgSetRequest) As IMsgSetResponse
            If m_company Is Nothing Then Throw New COMException("BeginSession has not been called.")
            m_company.Refresh()
            Dim res As New IMsgSetResponse
            For Each r As QBRequest In request.Requests
                res.ResponseList.Items.Add(r.Run(m_company))
            Next
            Return res
        End Function
    End Class

    ''' <summary>A request of a message set.</summary>
    Public MustInherit Class QBRequest
        Friend MustOverride Function Run(ByVal c As QBCompany) As IResponse
    End Class

    Public Class IMsgSetRequest
        Friend ReadOnly Requests As New List(Of QBRequest)

        Private Function Add(Of T As QBRequest)(ByVal r As T) As T
            Requests.Add(r)
            Return r
        End Function
        Public Sub ClearRequests()
            Requests.Clear()
        End Sub
        Public Function AppendHostQueryRq() As IHostQuery
            Return Add(New IHostQuery)
        End Function
        Public Function AppendPurchaseOrderQueryRq() As IPurchaseOrderQuery
            Return Add(New IPurchaseOrderQuery)
        End Function
        Public Function AppendSalesOrderQueryRq() As ISalesOrderQuery
            Return Add(New ISalesOrderQuery)
        End Function
        Public Function AppendInvoiceQueryRq() As IInvoiceQuery
            Return Add(New IInvoiceQuery)
        End Function
        Public Function AppendAccountQueryRq() As IAccountQuery
            Return Add(New IAccountQuery)
        End Function
        Public Function AppendItemQueryRq() As IItemQuery
            Return Add(New IItemQuery)
        End Function
        Public Function AppendItemDiscountQueryRq() As IItemDiscountQuery
            Return Add(New IItemDiscountQuery)
        End Function
        Public Function AppendUnitOfMeasureSetQueryRq() As IUnitOfMeasureSetQuery
            Return Add(New IUnitOfMeasureSetQuery)
        End Function
        Public Function AppendItemReceiptAddRq() As IItemReceiptAdd
            Return Add(New IItemReceiptAdd)
        End Function
        Public Function AppendInvoiceAddRq() As IInvoiceAdd
            Return Add(New IInvoiceAdd)
        End Function
        Public Function AppendToDoAddRq() As IToDoAdd
            Return Add(New IToDoAdd)
        End Function
        Public Function AppendTxnDisplayModRq() As ITxnDisplayMod
            Return Add(New ITxnDisplayMod)
        End Function
    End Class

    Public Class IMsgSetResponse
        Public ReadOnly Property ResponseList As New IResponseList
    End Class

    Public Class IResponseList
        Inherits QBList(Of IResponse)
    End Class

    ''' <summary>
    ''' StatusCode 0 is success, 1 is "no records", 500 names the TxnID that was not found in double
    ''' quotes in StatusMessage, and every other code is an error told by StatusMessage. Detail
    ''' holds the answer: a Ret list for queries, the new Ret for item receipt and invoice adds.
    ''' </summary>
    Public Class IResponse
        Public ReadOnly Property StatusCode As Integer
        Public ReadOnly Property StatusMessage As String
        Public ReadOnly Property Detail As Object

        Friend Sub New(ByVal code As Integer, ByVal message As String, ByVal detail As Object)
            StatusCode = code
            StatusMessage = message
            Me.Detail = detail
        End Sub
        Friend Shared Function Ok(ByVal detail As Object) As IResponse
            Return New IResponse(0, "Status OK", detail)
        End Function
        Friend Shared Function NoRecords() As IResponse
            Return New IResponse(1, "No records in the company file match the query.", Nothing)
        End Function
        Friend Shared Function NotFound(ByVal id As String) As IResponse
            Return New IResponse(500, "The object """ & id & """ asked for was not found in the company file.", Nothing)
        End Function
        Friend Shared Function Failed(ByVal code As Integer, ByVal message As String) As IResponse
            Return New IResponse(code, message, Nothing)
        End Function
    End Class

    ''' <summary>
    ''' The company file: one XML element per list entry or transaction under the root, named and
    ''' shaped like the response it gives (PurchaseOrderRet, ItemInventoryRet, ...), plus HostRet.
    ''' </summary>
    Friend Class QBCompany
        Friend Shared ReadOnly ItemKinds As String() = {"ItemServiceRet", "ItemInventoryRet", "ItemInventoryAssemblyRet", "ItemNonInventoryRet",
                                                        "ItemOtherChargeRet", "ItemGroupRet", "ItemDiscountRet", "ItemSalesTaxRet"}
        Private ReadOnly m_path As String
        Private m_stamp As Date
        Friend Doc As XDocument

        Friend Sub New(ByVal path As String)
            m_path = path
            Load()
        End Sub
        Friend ReadOnly Property Root As XElement
            Get
                Return Doc.Root
            End Get
        End Property
        Private Sub Load()
            Doc = XDocument.Load(m_path)
            m_stamp = IO.File.GetLastWriteTimeUtc(m_path)
        End Sub
        ''' <summary>Reads the file again when another program changed it.</summary>
        Friend Sub Refresh()
            If IO.File.GetLastWriteTimeUtc(m_path) <> m_stamp Then Load()
        End Sub
        Friend Sub Save()
            Doc.Save(m_path)
            m_stamp = IO.File.GetLastWriteTimeUtc(m_path)
        End Sub

        ''' <summary>A new TxnID or ListID: a running number (kept in the root's NextID) and the time.</summary>
        Friend Function NewID() As String
            Dim n As Integer = 1
            If Root.Attribute("NextID") IsNot Nothing Then n = CInt(Root.Attribute("NextID").Value)
            Root.SetAttributeValue("NextID", n + 1)
            Return n.ToString("X") & "-" & CLng((Date.UtcNow - New Date(1970, 1, 1)).TotalSeconds).ToString(CultureInfo.InvariantCulture)
        End Function
        Friend Shared Function Stamp() As String
            Return Date.Now.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function IsLine(ByVal x As XElement) As Boolean
            Return x.Name.LocalName.EndsWith("LineRet") OrElse IsGroup(x)
        End Function
        Friend Shared Function IsGroup(ByVal x As XElement) As Boolean
            Return x.Name.LocalName.EndsWith("LineGroupRet")
        End Function

        Friend Function FindTxn(ByVal kind As String, ByVal txnID As String) As XElement
            Return Root.Elements(kind).FirstOrDefault(Function(x) QBXml.Text(x, "TxnID") = txnID)
        End Function
        ''' <summary>The list entry of one of the kinds that the reference names by ListID or by full name.</summary>
        Friend Function FindRef(ByVal ref As IQBBaseRef, ByVal ParamArray kinds As String()) As XElement
            Return Root.Elements().FirstOrDefault(Function(x) kinds.Contains(x.Name.LocalName) AndAlso Matches(x, ref))
        End Function
        Private Shared Function Matches(ByVal x As XElement, ByVal ref As IQBBaseRef) As Boolean
            If ref.ListID.IsSet() Then Return QBXml.Text(x, "ListID") = ref.ListID.GetValue()
            If ref.FullName.IsSet() Then Return String.Equals(If(QBXml.Text(x, "FullName"), QBXml.Text(x, "Name")), ref.FullName.GetValue(), StringComparison.OrdinalIgnoreCase)
            Return False
        End Function
        Friend Shared Function RefText(ByVal ref As IQBBaseRef) As String
            Return If(ref.ListID.IsSet(), ref.ListID.GetValue(), ref.FullName.GetAsString())
        End Function

        ''' <summary>
        ''' A copy of x as the request asks for it: only the elements in include (all when it is
        ''' empty), lines only withLines, and only the custom fields of the owners asked for.
        ''' </summary>
        Friend Function Shape(ByVal x As XElement, ByVal include As IBSTRList, ByVal owners As IBSTRList, ByVal withLines As Boolean) As XElement
            Dim c As New XElement(x)
            For Each ch As XElement In c.Elements().ToList()
                If (Not withLines AndAlso IsLine(ch)) OrElse (include.Count > 0 AndAlso Not include.Has(ch.Name.LocalName)) Then ch.Remove()
            Next
            For Each d As XElement In c.Descendants("DataExtRet").ToList()
                If Not owners.Has(If(QBXml.Text(d, "OwnerID"), "0")) Then d.Remove()
            Next
            ' A line shows its item's public custom fields, unless it has its own of that name.
            If owners.Has("0") Then
                For Each line As XElement In c.Descendants().Where(AddressOf IsLine).ToList()
                    Dim r As XElement = If(line.Element("ItemRef"), line.Element("ItemGroupRef"))
                    Dim item As XElement = If(r Is Nothing, Nothing, FindItem(QBXml.Text(r, "ListID"), QBXml.Text(r, "FullName")))
                    If item Is Nothing Then Continue For
                    For Each d As XElement In item.Elements("DataExtRet").Where(Function(e) If(QBXml.Text(e, "OwnerID"), "0") = "0")
                        Dim n As String = QBXml.Text(d, "DataExtName")
                        If Not line.Elements("DataExtRet").Any(Function(o) QBXml.Text(o, "DataExtName") = n) Then line.Add(New XElement(d))
                    Next
                Next
            End If
            Return c
        End Function
        Private Function FindItem(ByVal listID As String, ByVal fullName As String) As XElement
            Return Root.Elements().FirstOrDefault(Function(x) ItemKinds.Contains(x.Name.LocalName) AndAlso
                If(listID IsNot Nothing, QBXml.Text(x, "ListID") = listID, String.Equals(QBXml.Text(x, "FullName"), fullName, StringComparison.OrdinalIgnoreCase)))
        End Function
    End Class
End Namespace
