Namespace Verification

    ''' <summary>
    ''' The data the desktop programs share: the company file's facts, the loaded transactions and
    ''' their lines, the item, unit and discount lists, and the handheld's counts (Update) with their
    ''' serial and lot numbers (LineDetailData). A typed row's getter throws when its column is null.
    ''' </summary>
    <System.ComponentModel.DesignerCategory("code")>
    Public Class QBData
        Inherits DataSet

        ''' <summary>
        ''' Each table is built once with the data set and never replaced, so code may keep a
        ''' reference to any of these fields for the data set's lifetime.
        ''' </summary>
        Public ReadOnly QBFileInfo As New QBFileInfoDataTable
        ''' <summary>
        ''' TxnLine rows belong to a Transaction row by having an equal TxnID value; no DataRelation
        ''' is defined between any of these tables, so rows are matched by comparing values.
        ''' </summary>
        Public ReadOnly Transaction As New TransactionDataTable
        Public ReadOnly TxnLine As New TxnLineDataTable
        Public ReadOnly ItemList As New ItemListDataTable
        Public ReadOnly UOM As New UOMDataTable
        Public ReadOnly DiscountItems As New DiscountItemsDataTable
        Public ReadOnly Update As New UpdateDataTable
        ''' <summary>
        ''' LineDetailData shares the TxnID, RefN, Entity, Who and _Item columns with Update, and
        ''' the two are matched on those values.
        ''' </summary>
        Public ReadOnly LineDetailData As New LineDetailDataDataTable

        ''' <summary>
        ''' Field initializers run before this body, so every table already has its columns when it
        ''' is registered.
        ''' </summary>
        Public Sub New()
            ' DataSetName becomes the root element name when the set is written to or read from
            ' XML.
            DataSetName = "QBData"
            ' Table names must differ within a data set, and each table passes its own name to
            ' QBTable, so adding a table that repeats one of these names throws here.
            Tables.AddRange(New DataTable() {QBFileInfo, Transaction, TxnLine, ItemList, UOM, DiscountItems, Update, LineDetailData})
        End Sub

        ''' <summary>Adds columns given as name, type pairs.</summary>
        Private Shared Sub AddColumns(ByVal t As DataTable, ByVal ParamArray cols() As Object)
            ' Walks the list two entries at a time: cols(i) is the column name and cols(i + 1) its
            ' type, so ("Country", S, "XmlMajor", GetType(Short)) yields two columns. An odd count
            ' reads past the end on the last step and throws IndexOutOfRangeException.
            For i As Integer = 0 To cols.Length - 1 Step 2
                ' Columns.Add throws DuplicateNameException when a name repeats within one table.
                t.Columns.Add(CStr(cols(i)), CType(cols(i + 1), Type))
            Next
        End Sub

        ''' <summary>
        ''' These are short aliases for the column types used in the AddColumns calls below; Short
        ''' and Integer columns pass GetType directly. Because VB names ignore case, AddColumns'
        ''' parameter t hides T inside that method.
        ''' </summary>
        Private Shared ReadOnly S As Type = GetType(String)
        Private Shared ReadOnly D As Type = GetType(Double)
        Private Shared ReadOnly B As Type = GetType(Boolean)
        Private Shared ReadOnly T As Type = GetType(Date)

        ''' <summary>A table whose rows are of type R.</summary>
        Public MustInherit Class QBTable(Of R As DataRow)
            Inherits DataTable
            ''' <summary>
            ''' The name becomes the TableName by which the data set and XML know the table.
            ''' </summary>
            Protected Sub New(ByVal name As String)
                MyBase.New(name)
            End Sub
            ''' <summary>
            ''' The default property lets callers write table(i); it indexes Rows by position and
            ''' casts to R, and a position outside 0 to Rows.Count - 1 throws
            ''' IndexOutOfRangeException.
            ''' </summary>
            Default Public ReadOnly Property Item(ByVal index As Integer) As R
                Get
                    Return CType(Rows(index), R)
                End Get
            End Property
            ''' <summary>
            ''' Tells DataTable which row class this table holds, so row arrays it builds, such as
            ''' those from Select, are typed as R; the rows themselves come from each table's
            ''' NewRowFromBuilder.
            ''' </summary>
            Protected Overrides Function GetRowType() As Type
                Return GetType(R)
            End Function
            ''' <summary>
            ''' Rows.Find needs a primary key, and only ItemList, UOM and DiscountItems set one; on
            ''' the other tables it throws MissingPrimaryKeyException. Keys go in PrimaryKey column
            ''' order, and when no row matches, the Nothing that comes back passes through CType
            ''' unchanged.
            ''' </summary>
            Protected Function Find(ByVal ParamArray keys() As Object) As R
                Return CType(Rows.Find(keys), R)
            End Function
        End Class

        ''' <summary>A row of one transaction.</summary>
        Public MustInherit Class QBTxnRow
            Inherits DataRow
            ''' <summary>
            ''' Rows are only built by a table's NewRowFromBuilder, which supplies the
            ''' DataRowBuilder; being Friend, the constructor cannot be called from outside the
            ''' assembly.
            ''' </summary>
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            ''' <summary>
            ''' The property reads its column by name, so every table whose rows derive from this
            ''' class needs a TxnID column; Transaction, TxnLine, Update and LineDetailData all
            ''' define it.
            ''' </summary>
            Public Property TxnID As String
                Get
                    Return CStr(Me("TxnID"))
                End Get
                Set(ByVal v As String)
                    Me("TxnID") = v
                End Set
            End Property
        End Class

        ''' <summary>A row of the handheld's counts: the transaction's ref number and its vendor or customer.</summary>
        Public MustInherit Class QBCountRow
            Inherits QBTxnRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            ''' <summary>
            ''' RefN and Entity are also read by name, so any table built on QBCountRow rows must
            ''' add both columns, as Update and LineDetailData do.
            ''' </summary>
            Public Property RefN As String
                Get
                    Return CStr(Me("RefN"))
                End Get
                Set(ByVal v As String)
                    Me("RefN") = v
                End Set
            End Property
            Public Property Entity As String
                Get
                    Return CStr(Me("Entity"))
                End Get
                Set(ByVal v As String)
                    Me("Entity") = v
                End Set
            End Property
        End Class

        Public Class QBFileInfoDataTable
            Inherits QBTable(Of QBFileInfoRow)
            Public Sub New()
                MyBase.New("QBFileInfo")
                ' XmlMajor and XmlMinor are Short columns, so values stored through the row must
                ' lie between -32768 and 32767.
                AddColumns(Me, "Country", S, "XmlMajor", GetType(Short), "XmlMinor", GetType(Short))
            End Sub
            ''' <summary>
            ''' DataTable calls this from NewRow and when it loads rows, so every row in this table
            ''' is a QBFileInfoRow; each table below overrides it the same way for its own row
            ''' class.
            ''' </summary>
            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                Return New QBFileInfoRow(builder)
            End Function
        End Class

        Public Class QBFileInfoRow
            Inherits DataRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public Property Country As String
                Get
                    Return CStr(Me("Country"))
                End Get
                Set(ByVal v As String)
                    Me("Country") = v
                End Set
            End Property
            Public Property XmlMajor As Short
                Get
                    Return CShort(Me("XmlMajor"))
                End Get
                Set(ByVal v As Short)
                    Me("XmlMajor") = v
                End Set
            End Property
            Public Property XmlMinor As Short
                Get
                    Return CShort(Me("XmlMinor"))
                End Get
                Set(ByVal v As Short)
                    Me("XmlMinor") = v
                End Set
            End Property
        End Class

        Public Class TransactionDataTable
            Inherits QBTable(Of TransactionRow)
            Public Sub New()
                MyBase.New("Transaction")
                ' ModDate, DDate and DueDate are Date, ItemCount and TotalAmount are Double,
                ' IsToBePrinted and IsClosed are Boolean, and the rest are String. With no key on
                ' TxnID, duplicate TxnID rows are accepted and a TxnID filter may return more than
                ' one row.
                AddColumns(Me, "TxnID", S, "RefN", S, "Name", S, "_Class", S, "ModDate", T, "DDate", T, "DueDate", T,
                           "Address1", S, "Address2", S, "ShipMethod", S, "Memo", S, "Msg", S, "IsToBePrinted", B,
                           "IsClosed", B, "ItemCount", D, "TotalAmount", D, "Other", S, "PON", S, "Status", S)
            End Sub
            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                Return New TransactionRow(builder)
            End Function
            ''' <summary>
            ''' The new row is detached, with every column DBNull because this table sets no
            ''' defaults, and its typed getters throw until those columns are set; it joins the
            ''' table only through AddTransactionRow.
            ''' </summary>
            Public Function NewTransactionRow() As TransactionRow
                Return CType(NewRow(), TransactionRow)
            End Function
            ''' <summary>
            ''' Rows.Add throws if the row already belongs to a table, this one included, or was
            ''' created by a different table.
            ''' </summary>
            Public Sub AddTransactionRow(ByVal row As TransactionRow)
                Rows.Add(row)
            End Sub
        End Class

        Public Class TransactionRow
            Inherits QBTxnRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public Property RefN As String
                Get
                    Return CStr(Me("RefN"))
                End Get
                Set(ByVal v As String)
                    Me("RefN") = v
                End Set
            End Property
            Public Property Name As String
                Get
                    Return CStr(Me("Name"))
                End Get
                Set(ByVal v As String)
                    Me("Name") = v
                End Set
            End Property
            Public Property _Class As String
                Get
                    Return CStr(Me("_Class"))
                End Get
                Set(ByVal v As String)
                    Me("_Class") = v
                End Set
            End Property
            Public Property ModDate As Date
                Get
                    ' The stored Date comes back as it was set, with its time of day; the print
                    ' document checks IsNull before it reads DDate.
                    Return CDate(Me("ModDate"))
                End Get
                Set(ByVal v As Date)
                    Me("ModDate") = v
                End Set
            End Property
            Public Property DDate As Date
                Get
                    Return CDate(Me("DDate"))
                End Get
                Set(ByVal v As Date)
                    Me("DDate") = v
                End Set
            End Property
            Public Property DueDate As Date
                Get
                    Return CDate(Me("DueDate"))
                End Get
                Set(ByVal v As Date)
                    Me("DueDate") = v
                End Set
            End Property
            Public Property Address1 As String
                Get
                    Return CStr(Me("Address1"))
                End Get
                Set(ByVal v As String)
                    Me("Address1") = v
                End Set
            End Property
            Public Property Address2 As String
                Get
                    Return CStr(Me("Address2"))
                End Get
                Set(ByVal v As String)
                    Me("Address2") = v
                End Set
            End Property
            Public Property ShipMethod As String
                Get
                    Return CStr(Me("ShipMethod"))
                End Get
                Set(ByVal v As String)
                    Me("ShipMethod") = v
                End Set
            End Property
            Public Property Memo As String
                Get
                    Return CStr(Me("Memo"))
                End Get
                Set(ByVal v As String)
                    Me("Memo") = v
                End Set
            End Property
            Public Property Msg As String
                Get
                    Return CStr(Me("Msg"))
                End Get
                Set(ByVal v As String)
                    Me("Msg") = v
                End Set
            End Property
            Public Property IsToBePrinted As Boolean
                Get
                    Return CBool(Me("IsToBePrinted"))
                End Get
                Set(ByVal v As Boolean)
                    Me("IsToBePrinted") = v
                End Set
            End Property
            Public Property IsClosed As Boolean
                Get
                    Return CBool(Me("IsClosed"))
                End Get
                Set(ByVal v As Boolean)
                    Me("IsClosed") = v
                End Set
            End Property
            Public Property ItemCount As Double
                Get
                    ' ItemCount is a Double rather than an integer, so fractional quantities are
                    ' kept.
                    Return CDbl(Me("ItemCount"))
                End Get
                Set(ByVal v As Double)
                    Me("ItemCount") = v
                End Set
            End Property
            Public Property TotalAmount As Double
                Get
                    Return CDbl(Me("TotalAmount"))
                End Get
                Set(ByVal v As Double)
                    Me("TotalAmount") = v
                End Set
            End Property
            Public Property Other As String
                Get
                    Return CStr(Me("Other"))
                End Get
                Set(ByVal v As String)
                    Me("Other") = v
                End Set
            End Property
            Public Property PON As String
                Get
                    Return CStr(Me("PON"))
                End Get
                Set(ByVal v As String)
                    Me("PON") = v
                End Set
            End Property
            ''' <summary>The status shown in the main window: the load's or the handheld's.</summary>
            Public Property Status As String
                Get
                    ' Unlike TxnLine's Status, this is free text with no default, so a new row
                    ' holds DBNull here until it is set.
                    Return CStr(Me("Status"))
                End Get
                Set(ByVal v As String)
                    Me("Status") = v
                End Set
            End Property
        End Class

        Public Class TxnLineDataTable
            Inherits QBTable(Of TxnLineRow)
            Public Sub New()
                MyBase.New("TxnLine")
                ' The print document shows LineQty as the ordered amount and PrevQty under the
                ' completed heading on packing slips, and RemQty as the pick-list quantity;
                ' Conversion is a Double and Status is stored as Integer.
                AddColumns(Me, "TxnID", S, "Name", S, "Type", S, "Status", GetType(Integer), "LineQty", D, "PrevQty", D,
                           "ScanQty", D, "RemQty", D, "HasSerial", B, "HasLot", B, "Unit", S, "Conversion", D,
                           "Description", S, "Location", S, "Barcode", S, "Other1", S, "Other2", S, "IsClosed", B)
                ' The column stores Integer while the default is a StatusType value, and
                ' DataColumn converts it. A row from NewTxnLineRow therefore starts at Open, while
                ' every other column is DBNull.
                Columns("Status").DefaultValue = StatusType.Open
            End Sub
            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                Return New TxnLineRow(builder)
            End Function
            ''' <summary>
            ''' Like NewTransactionRow, this returns a row that stays detached until AddTxnLineRow
            ''' adds it.
            ''' </summary>
            Public Function NewTxnLineRow() As TxnLineRow
                Return CType(NewRow(), TxnLineRow)
            End Function
            Public Sub AddTxnLineRow(ByVal row As TxnLineRow)
                Rows.Add(row)
            End Sub
        End Class

        Public Class TxnLineRow
            Inherits QBTxnRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public Property Name As String
                Get
                    Return CStr(Me("Name"))
                End Get
                Set(ByVal v As String)
                    Me("Name") = v
                End Set
            End Property
            Public Property Type As String
                Get
                    Return CStr(Me("Type"))
                End Get
                Set(ByVal v As String)
                    Me("Type") = v
                End Set
            End Property
            Public Property Status As StatusType
                Get
                    ' The stored Integer is cast to StatusType without any check that it names a
                    ' defined member, so an unnamed number comes back as that bare number; the
                    ' setter stores the enum's underlying Integer.
                    Return CType(Me("Status"), StatusType)
                End Get
                Set(ByVal v As StatusType)
                    Me("Status") = v
                End Set
            End Property
            Public Property LineQty As Double
                Get
                    Return CDbl(Me("LineQty"))
                End Get
                Set(ByVal v As Double)
                    Me("LineQty") = v
                End Set
            End Property
            Public Property PrevQty As Double
                Get
                    Return CDbl(Me("PrevQty"))
                End Get
                Set(ByVal v As Double)
                    Me("PrevQty") = v
                End Set
            End Property
            Public Property ScanQty As Double
                Get
                    Return CDbl(Me("ScanQty"))
                End Get
                Set(ByVal v As Double)
                    Me("ScanQty") = v
                End Set
            End Property
            Public Property RemQty As Double
                Get
                    Return CDbl(Me("RemQty"))
                End Get
                Set(ByVal v As Double)
                    Me("RemQty") = v
                End Set
            End Property
            Public Property HasSerial As Boolean
                Get
                    Return CBool(Me("HasSerial"))
                End Get
                Set(ByVal v As Boolean)
                    Me("HasSerial") = v
                End Set
            End Property
            Public Property HasLot As Boolean
                Get
                    Return CBool(Me("HasLot"))
                End Get
                Set(ByVal v As Boolean)
                    Me("HasLot") = v
                End Set
            End Property
            Public Property Unit As String
                Get
                    Return CStr(Me("Unit"))
                End Get
                Set(ByVal v As String)
                    Me("Unit") = v
                End Set
            End Property
            Public Property Conversion As Double
                Get
                    Return CDbl(Me("Conversion"))
                End Get
                Set(ByVal v As Double)
                    Me("Conversion") = v
                End Set
            End Property
            Public Property Description As String
                Get
                    Return CStr(Me("Description"))
                End Get
                Set(ByVal v As String)
                    Me("Description") = v
                End Set
            End Property
            Public Property Location As String
                Get
                    Return CStr(Me("Location"))
                End Get
                Set(ByVal v As String)
                    Me("Location") = v
                End Set
            End Property
            Public Property Barcode As String
                Get
                    Return CStr(Me("Barcode"))
                End Get
                Set(ByVal v As String)
                    Me("Barcode") = v
                End Set
            End Property
            Public Property Other1 As String
                Get
                    Return CStr(Me("Other1"))
                End Get
                Set(ByVal v As String)
                    Me("Other1") = v
                End Set
            End Property
            Public Property Other2 As String
                Get
                    Return CStr(Me("Other2"))
                End Get
                Set(ByVal v As String)
                    Me("Other2") = v
                End Set
            End Property
            Public Property IsClosed As Boolean
                Get
                    Return CBool(Me("IsClosed"))
                End Get
                Set(ByVal v As Boolean)
                    Me("IsClosed") = v
                End Set
            End Property
        End Class

        Public Class ItemListDataTable
            Inherits QBTable(Of ItemListRow)
            Public Sub New()
                MyBase.New("ItemList")
                ' Serial and Lot have no typed properties on ItemListRow, so they are read by
                ' column name.
                AddColumns(Me, "Name", S, "Type", S, "UOM", S, "Serial", B, "Lot", B)
                ' Keying on Name makes item names unique and non-null, and adding a repeated name
                ' throws ConstraintException. Matching follows the data set's CaseSensitive
                ' setting, false by default, so FindByName("widget") also finds "Widget".
                PrimaryKey = New DataColumn() {Columns("Name")}
            End Sub
            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                Return New ItemListRow(builder)
            End Function
            ''' <summary>
            ''' Returns Nothing when no item has this name.
            ''' </summary>
            Public Function FindByName(ByVal Name As String) As ItemListRow
                Return Find(Name)
            End Function
        End Class

        Public Class ItemListRow
            Inherits DataRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public Property Name As String
                Get
                    Return CStr(Me("Name"))
                End Get
                Set(ByVal v As String)
                    Me("Name") = v
                End Set
            End Property
            Public Property Type As String
                Get
                    Return CStr(Me("Type"))
                End Get
                Set(ByVal v As String)
                    Me("Type") = v
                End Set
            End Property
            ''' <summary>The full name of the item's unit of measure set.</summary>
            Public Property UOM As String
                Get
                    Return CStr(Me("UOM"))
                End Get
                Set(ByVal v As String)
                    Me("UOM") = v
                End Set
            End Property
        End Class

        Public Class UOMDataTable
            Inherits QBTable(Of UOMRow)
            Public Sub New()
                MyBase.New("UOM")
                AddColumns(Me, "ListID", S, "UnitName", S, "Abbreviation", S, "Ratio", D)
                ' The key pairs ListID with UnitName, so one unit set can list many units but each
                ' unit name only once within that set.
                PrimaryKey = New DataColumn() {Columns("ListID"), Columns("UnitName")}
            End Sub
            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                Return New UOMRow(builder)
            End Function
            ''' <summary>ListID holds the unit set's full name, the key the lines and items give.</summary>
            Public Function FindByListIDUnitName(ByVal ListID As String, ByVal UnitName As String) As UOMRow
                ' Arguments must be in PrimaryKey order, set name first; if they are swapped, the
                ' lookup searches for the wrong pair.
                Return Find(ListID, UnitName)
            End Function
        End Class

        Public Class UOMRow
            Inherits DataRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            ''' <summary>
            ''' UOMRow exposes only Abbreviation and Ratio, so ListID and UnitName are read by
            ''' column name.
            ''' </summary>
            Public Property Abbreviation As String
                Get
                    Return CStr(Me("Abbreviation"))
                End Get
                Set(ByVal v As String)
                    Me("Abbreviation") = v
                End Set
            End Property
            Public Property Ratio As Double
                Get
                    Return CDbl(Me("Ratio"))
                End Get
                Set(ByVal v As Double)
                    Me("Ratio") = v
                End Set
            End Property
        End Class

        Public Class DiscountItemsDataTable
            Inherits QBTable(Of DiscountItemsRow)
            Public Sub New()
                MyBase.New("DiscountItems")
                AddColumns(Me, "Name", S)
                ' Only the name is kept, so the table works as a set: FindByName(x) IsNot Nothing
                ' tells whether x is listed.
                PrimaryKey = New DataColumn() {Columns("Name")}
            End Sub
            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                Return New DiscountItemsRow(builder)
            End Function
            Public Function FindByName(ByVal Name As String) As DiscountItemsRow
                Return Find(Name)
            End Function
        End Class

        ''' <summary>
        ''' The row has no properties of its own, so its single column is read as Me("Name") or
        ''' found through the key.
        ''' </summary>
        Public Class DiscountItemsRow
            Inherits DataRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
        End Class

        ''' <summary>Counts from the handheld waiting to be posted, one row per counter, transaction and item.</summary>
        Public Class UpdateDataTable
            Inherits QBTable(Of UpdateRow)
            Public Sub New()
                MyBase.New("Update")
                ' TxnID, RefN and Entity serve QBCountRow, while Who, _Item and Qty belong to
                ' UpdateRow. No key is set, so one row per counter, transaction and item holds
                ' only if whoever fills the table keeps it that way.
                AddColumns(Me, "Selected", B, "Who", S, "TxnID", S, "_Item", S, "RefN", S, "Entity", S, "Qty", D)
                ' Only Selected has a default, so a new row starts unselected while its other
                ' columns are DBNull.
                Columns("Selected").DefaultValue = False
            End Sub
            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                Return New UpdateRow(builder)
            End Function
        End Class

        Public Class UpdateRow
            Inherits QBCountRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public Property Selected As Boolean
                Get
                    Return CBool(Me("Selected"))
                End Get
                Set(ByVal v As Boolean)
                    Me("Selected") = v
                End Set
            End Property
            Public Property Who As String
                Get
                    Return CStr(Me("Who"))
                End Get
                Set(ByVal v As String)
                    Me("Who") = v
                End Set
            End Property
            Public Property _Item As String
                Get
                    Return CStr(Me("_Item"))
                End Get
                Set(ByVal v As String)
                    Me("_Item") = v
                End Set
            End Property
            Public Property Qty As Double
                Get
                    ' Qty is a Double, so fractional counts survive; nothing here rounds it.
                    Return CDbl(Me("Qty"))
                End Get
                Set(ByVal v As Double)
                    Me("Qty") = v
                End Set
            End Property
        End Class

        ''' <summary>The serial or lot numbers (Detail) counted for an item, with their count.</summary>
        Public Class LineDetailDataDataTable
            Inherits QBTable(Of LineDetailDataRow)
            Public Sub New()
                MyBase.New("LineDetailData")
                ' Who, _Item, Detail and Qty have no typed properties on LineDetailDataRow and are
                ' read by column name; only _Class and TxnDeleted have properties.
                AddColumns(Me, "TxnID", S, "RefN", S, "Entity", S, "_Class", S, "TxnDeleted", B, "Who", S, "_Item", S,
                           "Detail", S, "Qty", D)
                ' New detail rows start with TxnDeleted False, so the flag is True only where it
                ' is set explicitly.
                Columns("TxnDeleted").DefaultValue = False
            End Sub
            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                Return New LineDetailDataRow(builder)
            End Function
        End Class

        Public Class LineDetailDataRow
            Inherits QBCountRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public Property _Class As String
                Get
                    Return CStr(Me("_Class"))
                End Get
                Set(ByVal v As String)
                    Me("_Class") = v
                End Set
            End Property
            Public Property TxnDeleted As Boolean
                Get
                    Return CBool(Me("TxnDeleted"))
                End Get
                Set(ByVal v As Boolean)
                    Me("TxnDeleted") = v
                End Set
            End Property
        End Class
    End Class

End Namespace
