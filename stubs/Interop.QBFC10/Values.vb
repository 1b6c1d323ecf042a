' Stand-in for QuickBooks' QBFC 10 interop: value wrappers, references, addresses, custom fields and lists.
Namespace Interop.QBFC10

    ''' <summary>Base of every value wrapper; the stand-in reads and writes the company file through it.</summary>
    Public MustInherit Class QBValueBase
        Friend MustOverride Sub SetText(ByVal text As String)
        Friend MustOverride Function GetText() As String
        Friend MustOverride Function IsSet() As Boolean
    End Class

    ''' <summary>A value of a request or a response. GetValue on a value that was never set throws.</summary>
    Public MustInherit Class QBValue(Of T)
        Inherits QBValueBase
        Private m_value As T
        Private m_set As Boolean

        Public Function GetValue() As T
            If Not m_set Then Throw New InvalidOperationException("The value is not set.")
            Return m_value
        End Function
        Public Sub SetValue(ByVal val As T)
            m_value = val
            m_set = True
        End Sub
        Friend Overrides Function IsSet() As Boolean
            Return m_set
        End Function
        Friend Function GetAsString() As String
            Return If(m_set, GetText(), "")
        End Function

        ''' <summary>True when a date is written without its time.</summary>
        Friend Overridable ReadOnly Property DateOnly As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overrides Sub SetText(ByVal text As String)
            Dim o As Object
            If GetType(T) Is GetType(String) Then
                o = text
            ElseIf GetType(T) Is GetType(Date) Then
                o = Date.Parse(text, CultureInfo.InvariantCulture, DateTimeStyles.None)
            ElseIf GetType(T) Is GetType(Boolean) Then
                o = XmlConvert.ToBoolean(text.Trim().ToLowerInvariant())
            ElseIf GetType(T) Is GetType(Double) Then
                o = XmlConvert.ToDouble(text.Trim())
            Else
                o = [Enum].Parse(GetType(T), text.Trim(), True)
            End If
            SetValue(DirectCast(o, T))
        End Sub

        Friend Overrides Function GetText() As String
            Dim o As Object = GetValue()
            If TypeOf o Is Date Then
                Return CDate(o).ToString(If(DateOnly, "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss"), CultureInfo.InvariantCulture)
            ElseIf TypeOf o Is Boolean Then
                Return If(CBool(o), "true", "false")
            ElseIf TypeOf o Is Double Then
                Return XmlConvert.ToString(CDbl(o))
            End If
            Return o.ToString()
        End Function
    End Class

    Public Class IQBStringType
        Inherits QBValue(Of String)
    End Class
    Public Class IQBIDType
        Inherits QBValue(Of String)
    End Class
    Public Class IQBGUIDType
        Inherits QBValue(Of String)
    End Class
    Public Class IQBBoolType
        Inherits QBValue(Of Boolean)
    End Class
    Public Class IQBQuanType
        Inherits QBValue(Of Double)
    End Class
    Public Class IQBAmountType
        Inherits QBValue(Of Double)
    End Class
    Public Class IQBFloatType
        Inherits QBValue(Of Double)
    End Class
    Public Class IQBDateType
        Inherits QBValue(Of Date)
        Friend Overrides ReadOnly Property DateOnly As Boolean
            Get
                Return True
            End Get
        End Property
    End Class
    Public Class IQBDateTimeType
        Inherits QBValue(Of Date)
        Private m_dateOnly As Boolean
        ''' <summary>asDateOnly drops the time: a filter then compares whole days.</summary>
        Public Overloads Sub SetValue(ByVal val As Date, ByVal asDateOnly As Boolean)
            SetValue(val)
            m_dateOnly = asDateOnly
        End Sub
        Friend Overrides ReadOnly Property DateOnly As Boolean
            Get
                Return m_dateOnly
            End Get
        End Property
    End Class
    Public Class IQBENTxnDisplayModTxnTypeType
        Inherits QBValue(Of ENTxnDisplayModTxnType)
    End Class

    ''' <summary>Account types; the company file writes them without the "at" prefix.</summary>
    Public Enum ENAccountType
        ''' <summary>
        ''' Only one account type is declared in this stub, whereas the QBFC enum lists every
        ''' QuickBooks account type (bank, expense, income and the rest); SetText parses names with
        ''' Enum.Parse, so any other account type name in the company file throws instead of being
        ''' read.
        ''' </summary>
        atAccountsReceivable
    End Enum

    ''' <summary>Transaction types the display request opens, under the numbers that the parts pass.</summary>
    Public Enum ENTxnDisplayModTxnType
        ''' <summary>
        ''' Only three transaction types are declared in this stub, while the QBFC enum covers many
        ''' more transaction kinds that the display request can open.
        ''' </summary>
        tdmttInvoice = 12
        tdmttPurchaseOrder = 15
        tdmttSalesOrder = 17
    End Enum

    Public Enum ENConnectionType
        ''' <summary>
        ''' Only the local connection type is declared in this stub, unlike the QBFC enum, which
        ''' also has launch-UI and remote connection types; OpenConnection2 ignores the value
        ''' anyway.
        ''' </summary>
        ctLocalQBD
    End Enum

    Public Enum ENOpenMode
        ''' <summary>
        ''' Only omDontCare is declared in this stub; the QBFC enum also has single-user and
        ''' multi-user modes, and BeginSession here ignores the mode it is given.
        ''' </summary>
        omDontCare
    End Enum

    ''' <summary>A read-only list of a response, or a list a request fills.</summary>
    Public Class QBList(Of T)
        Friend ReadOnly Items As New List(Of T)
        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
        Public Function GetAt(ByVal index As Integer) As T
            Return Items(index)
        End Function
    End Class

    ''' <summary>A list of strings (element names, owner IDs, TxnIDs, ref numbers, versions).</summary>
    Public Class IBSTRList
        Inherits QBList(Of String)
        Public Sub Add(ByVal val As String)
            Items.Add(val)
        End Sub
        Friend Function Has(ByVal val As String) As Boolean
            Return Items.Contains(val)
        End Function
    End Class

    Public Class IENAccountTypeList
        Inherits QBList(Of ENAccountType)
        Public Sub Add(ByVal val As ENAccountType)
            Items.Add(val)
        End Sub
    End Class

    ''' <summary>A list of request lines: Append adds one.</summary>
    Public Class QBAppendList(Of T As New)
        Inherits QBList(Of T)
        Public Function Append() As T
            Dim v As New T
            Items.Add(v)
            Return v
        End Function
    End Class

    ''' <summary>
    ''' Base of every response object. It is built from a copy of the element in the company file,
    ''' so it keeps the values of the moment of the query. An element missing from the file gives
    ''' Nothing.
    ''' </summary>
    Public MustInherit Class QBRet
        Friend ReadOnly E As XElement
        Friend Sub New(ByVal e As XElement)
            Me.E = e
        End Sub
        Friend Function Val(Of V As {QBValueBase, New})(ByVal name As String) As V
            Return QBXml.Val(Of V)(E, name)
        End Function
        Friend Function Str(ByVal name As String) As IQBStringType
            Return Val(Of IQBStringType)(name)
        End Function
        Friend Function Id(ByVal name As String) As IQBIDType
            Return Val(Of IQBIDType)(name)
        End Function
        Friend Function Bool(ByVal name As String) As IQBBoolType
            Return Val(Of IQBBoolType)(name)
        End Function
        Friend Function Quan(ByVal name As String) As IQBQuanType
            Return Val(Of IQBQuanType)(name)
        End Function
        Friend Function Amt(ByVal name As String) As IQBAmountType
            Return Val(Of IQBAmountType)(name)
        End Function
        Friend Function Day(ByVal name As String) As IQBDateType
            Return Val(Of IQBDateType)(name)
        End Function
        Friend Function Time(ByVal name As String) As IQBDateTimeType
            Return Val(Of IQBDateTimeType)(name)
        End Function
        Friend Function Ref(ByVal name As String) As IQBBaseRef
            Dim x As XElement = E.Element(name)
            Return If(x Is Nothing, Nothing, New IQBBaseRef(x))
        End Function
        Friend Function Addr(ByVal name As String) As IAddress
            Dim x As XElement = E.Element(name)
            Return If(x Is Nothing, Nothing, New IAddress(x))
        End Function
        Friend Function DataExt() As IDataExtRetList
            Return Lst(Of IDataExtRetList, IDataExtRet)(Function(x) If(x.Name.LocalName = "DataExtRet", New IDataExtRet(x), Nothing))
        End Function
        ''' <summary>A list of the child elements that make(x) accepts, or Nothing when there are none.</summary>
        Friend Function Lst(Of L As {QBList(Of T), New}, T)(ByVal make As Func(Of XElement, T)) As L
            Dim list As New L
            For Each x As XElement In E.Elements()
                Dim v As T = make(x)
                If v IsNot Nothing Then list.Items.Add(v)
            Next
            Return If(list.Count = 0, Nothing, list)
        End Function
    End Class

    ''' <summary>A reference to a list entry. A request's reference has both parts ready to set.</summary>
    Public Class IQBBaseRef
        Public ReadOnly Property ListID As IQBIDType
        Public ReadOnly Property FullName As IQBStringType
        Public Sub New()
            ListID = New IQBIDType
            FullName = New IQBStringType
        End Sub
        Friend Sub New(ByVal e As XElement)
            ListID = QBXml.Val(Of IQBIDType)(e, "ListID")
            FullName = QBXml.Val(Of IQBStringType)(e, "FullName")
        End Sub
        Friend Function IsSet() As Boolean
            Return ListID.IsSet() OrElse FullName.IsSet()
        End Function
    End Class

    Public Class IAddress
        Inherits QBRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public ReadOnly Property Addr1 As IQBStringType = Str("Addr1")
        Public ReadOnly Property Addr2 As IQBStringType = Str("Addr2")
        Public ReadOnly Property Addr3 As IQBStringType = Str("Addr3")
        Public ReadOnly Property Addr4 As IQBStringType = Str("Addr4")
        Public ReadOnly Property Addr5 As IQBStringType = Str("Addr5")
        Public ReadOnly Property City As IQBStringType = Str("City")
        Public ReadOnly Property State As IQBStringType = Str("State")
        Public ReadOnly Property PostalCode As IQBStringType = Str("PostalCode")
        Public ReadOnly Property Country As IQBStringType = Str("Country")
    End Class

    ''' <summary>A custom field value. OwnerID "0" marks the public custom fields.</summary>
    Public Class IDataExtRet
        Inherits QBRet
        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub
        Public ReadOnly Property OwnerID As IQBGUIDType = If(Val(Of IQBGUIDType)("OwnerID"), QBXml.Make(Of IQBGUIDType)("0"))
        Public ReadOnly Property DataExtName As IQBStringType = Str("DataExtName")
        Public ReadOnly Property DataExtValue As IQBStringType = Str("DataExtValue")
    End Class

    Public Class IDataExtRetList
        Inherits QBList(Of IDataExtRet)
    End Class

    ''' <summary>Reading and writing values in the company file's elements.</summary>
    Friend Module QBXml
        Friend Function Val(Of V As {QBValueBase, New})(ByVal e As XElement, ByVal name As String) As V
            Dim x As XElement = e.Element(name)
            If x Is Nothing Then Return Nothing
            Return Make(Of V)(x.Value)
        End Function
        Friend Function Make(Of V As {QBValueBase, New})(ByVal text As String) As V
            Dim r As New V
            r.SetText(text)
            Return r
        End Function
        Friend Function Text(ByVal e As XElement, ByVal name As String) As String
            Dim x As XElement = e.Element(name)
            Return If(x Is Nothing, Nothing, x.Value)
        End Function
        Friend Function Num(ByVal e As XElement, ByVal name As String, ByVal dflt As Double) As Double
            Dim s As String = Text(e, name)
            Return If(String.IsNullOrEmpty(s), dflt, XmlConvert.ToDouble(s.Trim()))
        End Function
        ''' <summary>Sets or adds the child element name to the value's text.</summary>
        Friend Sub Put(ByVal e As XElement, ByVal name As String, ByVal val As QBValueBase)
            If val IsNot Nothing AndAlso val.IsSet() Then e.SetElementValue(name, val.GetText())
        End Sub
        Friend Function RefElement(ByVal name As String, ByVal target As XElement) As XElement
            Return New XElement(name, New XElement("ListID", Text(target, "ListID")), New XElement("FullName", If(Text(target, "FullName"), Text(target, "Name"))))
        End Function
    End Module
End Namespace
