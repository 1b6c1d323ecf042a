'''<summary>
'''Represents a strongly typed in-memory cache of data.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0"),  _
 Global.System.Serializable(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.ComponentModel.ToolboxItem(true),  _
 Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedDataSetSchema"),  _
 Global.System.Xml.Serialization.XmlRootAttribute("InvoiceData"),  _
 Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.DataSet")>  _
Public Class InvoiceData
    Inherits Global.System.Data.DataSet
    
    ''' <summary>
    ''' Cached reference to the ILine table in the Tables collection, returned by the ILine
    ''' property. It must be refreshed through InitVars whenever the underlying table object
    ''' changes, as after Clone, deserialization, ReadXmlSerializable or removal of the table.
    ''' Otherwise the property would return a table this dataset no longer holds.
    ''' </summary>
    Private tableILine As ILineDataTable
    
    ''' <summary>
    ''' Starts as IncludeSchema, so serialized output carries the schema unless a caller changes it.
    ''' Clone copies it by hand because it lives in this private field.
    ''' </summary>
    Private _schemaSerializationMode As Global.System.Data.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
    
    ''' <summary>
    ''' Builds an empty dataset holding one ILine table. BeginInit and EndInit bracket InitClass so
    ''' the table and its columns are set up as one batch. The schema handlers are attached only
    ''' after InitClass has added the table, so that initial add never reaches SchemaChanged.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub New()
        MyBase.New
        Me.BeginInit
        Me.InitClass
        ' One handler serves both the Tables and Relations collections. SchemaChanged reacts only
        ' to removals, so adds and refreshes on either collection are ignored.
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler MyBase.Relations.CollectionChanged, schemaChangedHandler
        Me.EndInit
    End Sub
    
    ''' <summary>
    ''' Restores the dataset from serialized data. Passing false to the base constructor leaves
    ''' schema construction to the code below, and the data is loaded only after the schema exists.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context, false)
        ' In the binary form the base constructor has already rebuilt the tables. InitVars(false)
        ' therefore only rebinds the table field. Column binding is skipped because
        ' ILineDataTable's own serialization constructor already calls its InitVars.
        If (Me.IsBinarySerialized(info, context) = true) Then
            Me.InitVars(false)
            Dim schemaChangedHandler1 As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
            AddHandler Me.Tables.CollectionChanged, schemaChangedHandler1
            AddHandler Me.Relations.CollectionChanged, schemaChangedHandler1
            Return
        End If
        ' In the XML form the schema arrives as a string stored under the "XmlSchema" key and has
        ' to be parsed before any rows can be read.
        Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(String)),String)
        ' With the schema included, it is first read into a plain DataSet. ILine is then
        ' re-created as the typed ILineDataTable so rows come out as ILineRow objects. Merge with
        ' MissingSchemaAction.Add brings in the columns and any other tables.
        If (Me.DetermineSchemaSerializationMode(info, context) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
            ' If the incoming schema has no ILine table, no typed table is added and the later
            ' InitVars leaves tableILine as Nothing.
            If (Not (ds.Tables("ILine")) Is Nothing) Then
                MyBase.Tables.Add(New ILineDataTable(ds.Tables("ILine")))
            End If
            ' The dataset-level settings are copied before Merge so the merged tables inherit this
            ' dataset's locale, case sensitivity and namespace.
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            ' The preserveChanges argument of False lets the incoming rows and schema replace what
            ' is already there rather than keeping local changes.
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            ' When the schema was excluded, it is read straight into this instance and no typed
            ' table is substituted.
            Me.ReadXmlSchema(New Global.System.Xml.XmlTextReader(New Global.System.IO.StringReader(strSchema)))
        End If
        ' Row data is read only now, after the ILine table and its columns exist to receive it.
        Me.GetSerializationData(info, context)
        ' The handlers are attached last, so the table adds made while rebuilding the schema above
        ' never reach SchemaChanged.
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler Me.Relations.CollectionChanged, schemaChangedHandler
    End Sub
    
    ''' <summary>
    ''' Typed access to the ILine table through the cached field, with no lookup by name on each
    ''' call. It can be Nothing when the table was removed or was missing from a deserialized
    ''' schema.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.Browsable(false),  _
     Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Content)>  _
    Public ReadOnly Property ILine() As ILineDataTable
        Get
            Return Me.tableILine
        End Get
    End Property
    
    ''' <summary>
    ''' Overridden so the mode is kept in a field of this class, which Clone and InitClass set
    ''' explicitly.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.BrowsableAttribute(true),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Visible)>  _
    Public Overrides Property SchemaSerializationMode() As Global.System.Data.SchemaSerializationMode
        Get
            Return Me._schemaSerializationMode
        End Get
        Set
            Me._schemaSerializationMode = value
        End Set
    End Property
    
    ''' <summary>
    ''' Shadowed only to hide the collection from designer serialization. The schema is rebuilt by
    ''' InitClass rather than persisted as collection content.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Tables() As Global.System.Data.DataTableCollection
        Get
            Return MyBase.Tables
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.DesignerSerializationVisibilityAttribute(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>  _
    Public Shadows ReadOnly Property Relations() As Global.System.Data.DataRelationCollection
        Get
            Return MyBase.Relations
        End Get
    End Property
    
    ''' <summary>
    ''' Rebuilds the default schema of one ILine table inside a BeginInit/EndInit batch, the same
    ''' way the public constructor does.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Sub InitializeDerivedDataSet()
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub
    
    ''' <summary>
    ''' The base Clone copies the schema into a new instance, which is cast to InvoiceData. InitVars
    ''' then points the cached table and column fields at the clone's own objects, not at this
    ''' instance's. The serialization mode is copied by hand because the base knows nothing of the
    ''' private field.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Overrides Function Clone() As Global.System.Data.DataSet
        Dim cln As InvoiceData = CType(MyBase.Clone,InvoiceData)
        cln.InitVars
        cln.SchemaSerializationMode = Me.SchemaSerializationMode
        Return cln
    End Function
    
    ''' <summary>
    ''' Returning False keeps the Tables collection out of designer serialization, in line with the
    ''' Hidden visibility on the shadowed property.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Function ShouldSerializeTables() As Boolean
        Return false
    End Function
    
    ''' <summary>
    ''' Same as ShouldSerializeTables, for relations; this dataset defines none itself.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    ''' <summary>
    ''' Reads the dataset back during XML serialization and mirrors the deserialization constructor.
    ''' Reset clears the existing tables first, so the ILine table made by the constructor does not
    ''' collide with the typed copy added from the incoming data.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As Global.System.Xml.XmlReader)
        If (Me.DetermineSchemaSerializationMode(reader) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Me.Reset
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet()
            ds.ReadXml(reader)
            If (Not (ds.Tables("ILine")) Is Nothing) Then
                MyBase.Tables.Add(New ILineDataTable(ds.Tables("ILine")))
            End If
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            Me.InitVars
        Else
            ' Without an embedded schema the reader is applied to this instance as it stands, and
            ' InitVars then rebinds the table and column fields to whatever the read produced.
            Me.ReadXml(reader)
            Me.InitVars
        End If
    End Sub
    
    ''' <summary>
    ''' Writes the current schema into a memory stream, rewinds it and parses it back as an
    ''' XmlSchema object. Without resetting Position to 0 the reader would start at the end of the
    ''' stream and find nothing.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Function GetSchemaSerializable() As Global.System.Xml.Schema.XmlSchema
        Dim stream As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
        Me.WriteXmlSchema(New Global.System.Xml.XmlTextWriter(stream, Nothing))
        stream.Position = 0
        Return Global.System.Xml.Schema.XmlSchema.Read(New Global.System.Xml.XmlTextReader(stream), Nothing)
    End Function
    
    ''' <summary>
    ''' The common form, which rebinds both the table field and the table's column fields.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Overloads Sub InitVars()
        Me.InitVars(true)
    End Sub
    
    ''' <summary>
    ''' Looks ILine up by name in the base collection. The lookup gives Nothing when no such table
    ''' exists, which the guard below handles. The cast fails if a table named ILine exists but is
    ''' not an ILineDataTable. With initTable False only the table reference is refreshed.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Overloads Sub InitVars(ByVal initTable As Boolean)
        Me.tableILine = CType(MyBase.Tables("ILine"),ILineDataTable)
        If (initTable = true) Then
            If (Not (Me.tableILine) Is Nothing) Then
                Me.tableILine.InitVars
            End If
        End If
    End Sub
    
    ''' <summary>
    ''' Defines the default schema: one ILine table with constraints enforced. GetTypedTableSchema
    ''' reads the Namespace set here through a fresh instance, so changing it changes the fixed
    ''' attribute value that method publishes.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Sub InitClass()
        Me.DataSetName = "InvoiceData"
        Me.Prefix = ""
        Me.Namespace = "http://tempuri.org/ItemReceiptData.xsd"
        Me.EnforceConstraints = true
        Me.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
        Me.tableILine = New ILineDataTable()
        MyBase.Tables.Add(Me.tableILine)
    End Sub
    
    ''' <summary>
    ''' Follows the ShouldSerialize naming pattern read by designers, keeping the ILine property
    ''' from being persisted as separate content.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function ShouldSerializeILine() As Boolean
        Return false
    End Function
    
    ''' <summary>
    ''' Removal of a table or relation re-runs InitVars, so after ILine is removed the ILine
    ''' property returns Nothing rather than a detached table. Adding an ILine table back does not
    ''' rebind the field until InitVars is called again.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Sub SchemaChanged(ByVal sender As Object, ByVal e As Global.System.ComponentModel.CollectionChangeEventArgs)
        If (e.Action = Global.System.ComponentModel.CollectionChangeAction.Remove) Then
            Me.InitVars
        End If
    End Sub
    
    ''' <summary>
    ''' Schema provider named in this class's XmlSchemaProvider attribute. It returns a complex type
    ''' that accepts any element in the dataset's namespace. It adds the dataset's own schema to the
    ''' set unless a schema with the same target namespace and identical serialized bytes is already
    ''' there, so repeated calls do not register it twice.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Shared Function GetTypedDataSetSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
        Dim ds As InvoiceData = New InvoiceData()
        Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
        Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
        Dim any As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
        any.Namespace = ds.Namespace
        sequence.Items.Add(any)
        type.Particle = sequence
        Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
        If xs.Contains(dsSchema.TargetNamespace) Then
            Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
            Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
            Try 
                Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                ' The dataset schema is serialized once into s1. Each candidate schema in the same
                ' namespace is serialized into s2, which SetLength(0) empties before every reuse.
                dsSchema.Write(s1)
                Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                Do While schemas.MoveNext
                    schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                    s2.SetLength(0)
                    schema.Write(s2)
                    ' Unequal lengths cannot match, so the byte loop runs only when both
                    ' serializations are the same size.
                    If (s1.Length = s2.Length) Then
                        s1.Position = 0
                        s2.Position = 0
                        
                        ' ReadByte advances both streams before comparing, so the loop stops just
                        ' past the first differing byte. With two 5-byte streams that differ at
                        ' the third byte, s1.Position ends at 3, not 5, and the candidate is
                        ' rejected. Only a full match leaves Position equal to Length.
                        Do While ((s1.Position <> s1.Length)  _
                                    AndAlso (s1.ReadByte = s2.ReadByte))
                            
                            
                        Loop
                        If (s1.Position = s1.Length) Then
                            ' An identical schema is already registered, so the type is returned
                            ' without adding dsSchema again.
                            Return type
                        End If
                    End If
                    
                Loop
            Finally
                ' The Finally block closes both streams on every exit, including the early Return
                ' on a match.
                If (Not (s1) Is Nothing) Then
                    s1.Close
                End If
                If (Not (s2) Is Nothing) Then
                    s2.Close
                End If
            End Try
        End If
        ' Reached when the namespace was absent from the set or no registered schema matched byte
        ' for byte.
        xs.Add(dsSchema)
        Return type
    End Function
    
    ''' <summary>
    ''' Signature shared by the four typed row events of ILineDataTable, which pass
    ''' ILineRowChangeEvent in place of the untyped DataRowChangeEventArgs.
    ''' </summary>
    Public Delegate Sub ILineRowChangeEventHandler(ByVal sender As Object, ByVal e As ILineRowChangeEvent)
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0"),  _
     Global.System.Serializable(),  _
     Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Public Class ILineDataTable
        Inherits Global.System.Data.DataTable
        Implements Global.System.Collections.IEnumerable
        
        ''' <summary>
        ''' Column references used by every typed accessor on ILineRow. InitClass sets them when a
        ''' table is built fresh. InitVars sets them by name after cloning or deserialization.
        ''' </summary>
        Private columnTxnID As Global.System.Data.DataColumn
        
        Private columnTxnLineID As Global.System.Data.DataColumn
        
        Private columnQtyRem As Global.System.Data.DataColumn
        
        Private columnQty As Global.System.Data.DataColumn
        
        Private columnGrpMul As Global.System.Data.DataColumn
        
        Private columnItemName As Global.System.Data.DataColumn
        
        Private columnGroupName As Global.System.Data.DataColumn
        
        Private columnOrder As Global.System.Data.DataColumn
        
        Private columnSLN As Global.System.Data.DataColumn
        
        ''' <summary>
        ''' The table name "ILine" must match the name InvoiceData.InitVars and the deserialization
        ''' paths look up; otherwise the dataset's typed property would stay Nothing.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "ILine"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        
        ''' <summary>
        ''' Copies only table-level settings from a table read from a schema; columns and rows
        ''' arrive later through Merge. Case sensitivity, locale and namespace are copied only where
        ''' they differ from the source dataset, so matching values stay inherited from the new
        ''' parent. The source table must belong to a DataSet, or the comparisons fail on Nothing.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then
                Me.CaseSensitive = table.CaseSensitive
            End If
            If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then
                Me.Locale = table.Locale
            End If
            If (table.Namespace <> table.DataSet.Namespace) Then
                Me.Namespace = table.Namespace
            End If
            Me.Prefix = table.Prefix
            Me.MinimumCapacity = table.MinimumCapacity
        End Sub
        
        ''' <summary>
        ''' The base restores columns and rows from the serialized data, and InitVars then binds the
        ''' column fields to them by name.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Sub New(ByVal info As Global.System.Runtime.Serialization.SerializationInfo, ByVal context As Global.System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
            Me.InitVars
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property TxnIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTxnID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property TxnLineIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTxnLineID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property QtyRemColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnQtyRem
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property QtyColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnQty
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property GrpMulColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnGrpMul
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property ItemNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnItemName
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property GroupNameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnGroupName
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property OrderColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnOrder
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property SLNColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSLN
            End Get
        End Property
        
        ''' <summary>
        ''' Counts every entry in Rows. Rows marked Deleted but not yet accepted are included, since
        ''' they stay in the collection until changes are accepted.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.ComponentModel.Browsable(false)>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        ''' <summary>
        ''' Typed indexer over Rows; an index outside 0 to Count - 1 fails in the Rows lookup before
        ''' the cast.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As ILineRow
            Get
                Return CType(Me.Rows(index),ILineRow)
            End Get
        End Property
        
        ''' <summary>
        ''' These four events are raised after the matching base DataTable events, and only while at
        ''' least one handler is attached.
        ''' </summary>
        Public Event ILineRowChanging As ILineRowChangeEventHandler
        
        Public Event ILineRowChanged As ILineRowChangeEventHandler
        
        Public Event ILineRowDeleting As ILineRowChangeEventHandler
        
        Public Event ILineRowDeleted As ILineRowChangeEventHandler
        
        ''' <summary>
        ''' The row must come from NewILineRow on this table and must not already be in a table;
        ''' Rows.Add rejects rows that belong elsewhere.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Sub AddILineRow(ByVal row As ILineRow)
            Me.Rows.Add(row)
        End Sub
        
        ''' <summary>
        ''' The value array is assigned by position, so its order must match the column order set in
        ''' InitClass. A call with QtyRem 4, Qty 10 and GrpMul 2 therefore puts 4 in column 2, 10 in
        ''' column 3 and 2 in column 4. ItemArray converts or rejects each value against its column
        ''' type, for instance a Long for Order.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Function AddILineRow(ByVal TxnID As String, ByVal TxnLineID As String, ByVal QtyRem As Double, ByVal Qty As Double, ByVal GrpMul As Double, ByVal ItemName As String, ByVal GroupName As String, ByVal Order As Long, ByVal SLN As String) As ILineRow
            Dim rowILineRow As ILineRow = CType(Me.NewRow,ILineRow)
            Dim columnValuesArray() As Object = New Object() {TxnID, TxnLineID, QtyRem, Qty, GrpMul, ItemName, GroupName, Order, SLN}
            rowILineRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowILineRow)
            Return rowILineRow
        End Function
        
        ''' <summary>
        ''' Enumerates Rows directly, so each item is an ILineRow typed as Object, and changing Rows
        ''' during enumeration fails as it would for any Rows enumeration.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overridable Function GetEnumerator() As Global.System.Collections.IEnumerator Implements Global.System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function
        
        ''' <summary>
        ''' After the base Clone copies the columns, InitVars binds this clone's fields to its own
        ''' columns instead of leaving them unset.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As ILineDataTable = CType(MyBase.Clone,ILineDataTable)
            cln.InitVars
            Return cln
        End Function
        
        ''' <summary>
        ''' Lets the base create an empty ILineDataTable, not a plain DataTable, whenever it needs a
        ''' fresh instance of this table's type.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New ILineDataTable()
        End Function
        
        ''' <summary>
        ''' Binds the fields by column name. A name missing from the current schema leaves its field
        ''' Nothing, and the matching typed accessor on ILineRow fails later rather than here.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub InitVars()
            Me.columnTxnID = MyBase.Columns("TxnID")
            Me.columnTxnLineID = MyBase.Columns("TxnLineID")
            Me.columnQtyRem = MyBase.Columns("QtyRem")
            Me.columnQty = MyBase.Columns("Qty")
            Me.columnGrpMul = MyBase.Columns("GrpMul")
            Me.columnItemName = MyBase.Columns("ItemName")
            Me.columnGroupName = MyBase.Columns("GroupName")
            Me.columnOrder = MyBase.Columns("Order")
            Me.columnSLN = MyBase.Columns("SLN")
        End Sub
        
        ''' <summary>
        ''' Each column is created with its type and added in a fixed order. That order sets the
        ''' ordinals AddILineRow relies on: TxnID, TxnLineID, QtyRem, Qty, GrpMul, ItemName,
        ''' GroupName, Order, SLN.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Private Sub InitClass()
            Me.columnTxnID = New Global.System.Data.DataColumn("TxnID", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTxnID)
            Me.columnTxnLineID = New Global.System.Data.DataColumn("TxnLineID", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTxnLineID)
            Me.columnQtyRem = New Global.System.Data.DataColumn("QtyRem", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnQtyRem)
            Me.columnQty = New Global.System.Data.DataColumn("Qty", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnQty)
            Me.columnGrpMul = New Global.System.Data.DataColumn("GrpMul", GetType(Double), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnGrpMul)
            Me.columnItemName = New Global.System.Data.DataColumn("ItemName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnItemName)
            Me.columnGroupName = New Global.System.Data.DataColumn("GroupName", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnGroupName)
            Me.columnOrder = New Global.System.Data.DataColumn("Order", GetType(Long), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnOrder)
            Me.columnSLN = New Global.System.Data.DataColumn("SLN", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSLN)
        End Sub
        
        ''' <summary>
        ''' The new row is detached, with every column DBNull, until it is passed to AddILineRow or
        ''' Rows.Add.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function NewILineRow() As ILineRow
            Return CType(Me.NewRow,ILineRow)
        End Function
        
        ''' <summary>
        ''' Makes every row the base creates for this table an ILineRow, which is why the casts in
        ''' NewILineRow, Item and the event overrides hold.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New ILineRow(builder)
        End Function
        
        ''' <summary>
        ''' Reports ILineRow as this table's row type, so arrays of rows the base creates are typed
        ''' to match.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(ILineRow)
        End Function
        
        ''' <summary>
        ''' Base handling runs first, then the typed event is raised with the row cast to ILineRow.
        ''' The check on the event's backing field skips creating event arguments when nobody
        ''' listens.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.ILineRowChangedEvent) Is Nothing) Then
                RaiseEvent ILineRowChanged(Me, New ILineRowChangeEvent(CType(e.Row,ILineRow), e.Action))
            End If
        End Sub
        
        ''' <summary>
        ''' Raised before a change is committed, after the base notification; like the base event,
        ''' it fires for each change, including adds.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.ILineRowChangingEvent) Is Nothing) Then
                RaiseEvent ILineRowChanging(Me, New ILineRowChangeEvent(CType(e.Row,ILineRow), e.Action))
            End If
        End Sub
        
        ''' <summary>
        ''' Raised after a row has been marked deleted; the row object is still passed along in its
        ''' deleted state.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.ILineRowDeletedEvent) Is Nothing) Then
                RaiseEvent ILineRowDeleted(Me, New ILineRowChangeEvent(CType(e.Row,ILineRow), e.Action))
            End If
        End Sub
        
        ''' <summary>
        ''' Raised before deletion, after the base notification, with the row still readable.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.ILineRowDeletingEvent) Is Nothing) Then
                RaiseEvent ILineRowDeleting(Me, New ILineRowChangeEvent(CType(e.Row,ILineRow), e.Action))
            End If
        End Sub
        
        ''' <summary>
        ''' Rows.Remove takes the row out of the table entirely, unlike Delete, so no deleted-state
        ''' row is left for a later update pass.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub RemoveILineRow(ByVal row As ILineRow)
            Me.Rows.Remove(row)
        End Sub
        
        ''' <summary>
        ''' Schema provider for the table on its own. It describes content made of any number of
        ''' elements from the XML Schema namespace, followed by one diffgram element. Fixed
        ''' attributes carry the dataset namespace and the table type name. The dataset schema is
        ''' then added to the set under the same byte-for-byte duplicate check as
        ''' GetTypedDataSetSchema.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
            Dim ds As InvoiceData = New InvoiceData()
            Dim any1 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            ' A MinOccurs of 0 makes the schema part optional, and Decimal.MaxValue is how
            ' XmlSchemaAny expresses an unbounded MaxOccurs.
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            ' MinOccurs 1 with the default MaxOccurs of 1 requires exactly one diffgram element.
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute1.Name = "namespace"
            ' Taken from a fresh InvoiceData, so this fixed value always follows the namespace set
            ' in InvoiceData.InitClass.
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "ILineDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
            ' The duplicate check works as in GetTypedDataSetSchema: a same-length, byte-identical
            ' schema already in the set means the type is returned without calling Add.
            If xs.Contains(dsSchema.TargetNamespace) Then
                Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Try 
                    Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                    dsSchema.Write(s1)
                    Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                    Do While schemas.MoveNext
                        schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                        s2.SetLength(0)
                        schema.Write(s2)
                        If (s1.Length = s2.Length) Then
                            s1.Position = 0
                            s2.Position = 0
                            
                            Do While ((s1.Position <> s1.Length)  _
                                        AndAlso (s1.ReadByte = s2.ReadByte))
                                
                                
                            Loop
                            If (s1.Position = s1.Length) Then
                                Return type
                            End If
                        End If
                        
                    Loop
                Finally
                    If (Not (s1) Is Nothing) Then
                        s1.Close
                    End If
                    If (Not (s2) Is Nothing) Then
                        s2.Close
                    End If
                End Try
            End If
            ' No identical schema was found, so the dataset schema is registered before the type
            ' is returned.
            xs.Add(dsSchema)
            Return type
        End Function
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")>  _
    Public Class ILineRow
        Inherits Global.System.Data.DataRow
        
        ''' <summary>
        ''' Owning table, cast once at construction so every accessor reaches its column through the
        ''' table's cached column fields.
        ''' </summary>
        Private tableILine As ILineDataTable
        
        ''' <summary>
        ''' Rows are built only by the base through NewRowFromBuilder, which is why this constructor
        ''' is Friend. The cast to ILineDataTable holds because only that table creates these rows.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableILine = CType(Me.Table,ILineDataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property TxnID() As String
            Get
                ' A DBNull value cannot be cast to String, so the InvalidCastException is rethrown
                ' as StrongTypingException. Callers should test IsTxnIDNull before reading this
                ' property.
                Try 
                    Return CType(Me(Me.tableILine.TxnIDColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'TxnID' in table 'ILine' is DBNull.", e)
                End Try
            End Get
            Set
                ' Writes through the column reference; the column's type decides whether the
                ' assigned value is accepted or converted.
                Me(Me.tableILine.TxnIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property TxnLineID() As String
            Get
                Try 
                    Return CType(Me(Me.tableILine.TxnLineIDColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'TxnLineID' in table 'ILine' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableILine.TxnLineIDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property QtyRem() As Double
            Get
                ' A numeric column holding DBNull fails the Double cast the same way. Reading
                ' QtyRem on a fresh row from NewILineRow throws until a value is set, so test
                ' IsQtyRemNull first.
                Try 
                    Return CType(Me(Me.tableILine.QtyRemColumn),Double)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'QtyRem' in table 'ILine' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableILine.QtyRemColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property Qty() As Double
            Get
                ' Same DBNull rule as QtyRem: the getter throws StrongTypingException rather than
                ' returning 0 for a missing value.
                Try 
                    Return CType(Me(Me.tableILine.QtyColumn),Double)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Qty' in table 'ILine' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableILine.QtyColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property GrpMul() As Double
            Get
                ' Same DBNull rule; check IsGrpMulNull before reading so a missing value is not
                ' confused with a thrown exception.
                Try 
                    Return CType(Me(Me.tableILine.GrpMulColumn),Double)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'GrpMul' in table 'ILine' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableILine.GrpMulColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property ItemName() As String
            Get
                Try 
                    Return CType(Me(Me.tableILine.ItemNameColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ItemName' in table 'ILine' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableILine.ItemNameColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property GroupName() As String
            Get
                Try 
                    Return CType(Me(Me.tableILine.GroupNameColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'GroupName' in table 'ILine' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableILine.GroupNameColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property [Order]() As Long
            Get
                ' The column is typed Long, so the stored value is cast directly to Long; DBNull
                ' fails the cast and becomes StrongTypingException.
                Try 
                    Return CType(Me(Me.tableILine.OrderColumn),Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Order' in table 'ILine' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableILine.OrderColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property SLN() As String
            Get
                ' Same DBNull rule as the other string columns; check IsSLNNull first.
                Try 
                    Return CType(Me(Me.tableILine.SLNColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SLN' in table 'ILine' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableILine.SLNColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' True when the column holds DBNull, as it does on a new row or after SetTxnIDNull,
        ''' meaning the TxnID getter would throw.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsTxnIDNull() As Boolean
            Return Me.IsNull(Me.tableILine.TxnIDColumn)
        End Function
        
        ''' <summary>
        ''' Writing DBNull is the only way to clear a column through this class; afterwards the
        ''' TxnID getter throws until a value is set.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetTxnIDNull()
            Me(Me.tableILine.TxnIDColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsTxnLineIDNull() As Boolean
            Return Me.IsNull(Me.tableILine.TxnLineIDColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetTxnLineIDNull()
            Me(Me.tableILine.TxnLineIDColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsQtyRemNull() As Boolean
            Return Me.IsNull(Me.tableILine.QtyRemColumn)
        End Function
        
        ''' <summary>
        ''' After this the QtyRem getter throws rather than yielding a number, so readers must test
        ''' IsQtyRemNull.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetQtyRemNull()
            Me(Me.tableILine.QtyRemColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsQtyNull() As Boolean
            Return Me.IsNull(Me.tableILine.QtyColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetQtyNull()
            Me(Me.tableILine.QtyColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsGrpMulNull() As Boolean
            Return Me.IsNull(Me.tableILine.GrpMulColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetGrpMulNull()
            Me(Me.tableILine.GrpMulColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsItemNameNull() As Boolean
            Return Me.IsNull(Me.tableILine.ItemNameColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetItemNameNull()
            Me(Me.tableILine.ItemNameColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsGroupNameNull() As Boolean
            Return Me.IsNull(Me.tableILine.GroupNameColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetGroupNameNull()
            Me(Me.tableILine.GroupNameColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsOrderNull() As Boolean
            Return Me.IsNull(Me.tableILine.OrderColumn)
        End Function
        
        ''' <summary>
        ''' Clears Order to DBNull; IsOrderNull then returns True and the Order getter throws.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetOrderNull()
            Me(Me.tableILine.OrderColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsSLNNull() As Boolean
            Return Me.IsNull(Me.tableILine.SLNColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetSLNNull()
            Me(Me.tableILine.SLNColumn) = Global.System.Convert.DBNull
        End Sub
    End Class
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")>  _
    Public Class ILineRowChangeEvent
        Inherits Global.System.EventArgs
        
        ''' <summary>
        ''' The row and action are fixed at construction and exposed read-only, so each handler of
        ''' one raised event receives the same values.
        ''' </summary>
        Private eventRow As ILineRow
        
        ''' <summary>
        ''' The DataRowAction taken from the base event arguments, for example Add, Change or
        ''' Delete, telling handlers what happened to the row.
        ''' </summary>
        Private eventAction As Global.System.Data.DataRowAction
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New(ByVal row As ILineRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Row() As ILineRow
            Get
                Return Me.eventRow
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Action() As Global.System.Data.DataRowAction
            Get
                Return Me.eventAction
            End Get
        End Property
    End Class
End Class
