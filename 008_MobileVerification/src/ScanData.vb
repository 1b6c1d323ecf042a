' Defines a typed DataSet with six tables, typed accessors for each, a BINORDER relation from BINS
' to DETAILTOTAL, and the XML schema and serialization hooks the DataSet needs. The constructor
' builds the tables and relation in InitClass, then InitExpressions adds a computed
' DETAILTOTAL.ORD column that reads its parent through BINORDER, so the relation must exist before
' the expression is set. InitVars rebinds the cached table, column and relation fields by name
' whenever the schema is replaced: on Clone, on XML read, and when a table or relation is removed.
' The Shared properties DataDir, LIMode and CurRow hold one value per process, seen by every
' ScanData instance. TRANSDataTable adds typed row access, a TXNID primary key and a MARK column
' used by a clear-then-delete-unmarked sweep.
Option Strict Off
Option Explicit On

<Global.System.Xml.Serialization.XmlRootAttribute("ScanData"), _
 Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedDataSetSchema"), _
 Global.System.ComponentModel.DesignerCategoryAttribute("code")> _
Partial Public Class ScanData
    Inherits Global.System.Data.DataSet
    
    ''' <summary>
    ''' Cached typed table references, set by InitClass and re-read by InitVars; any of them is
    ''' Nothing when the current schema has no table of that name, for example after
    ''' ReadXmlSerializable reads XML lacking it.
    ''' </summary>
    Private tableTRANS As TRANSDataTable
    
    Private tableDETAIL As DETAILDataTable
    
    Private tableLINES As LINESDataTable
    
    Private tableSites As SitesDataTable
    
    Private tableDETAILTOTAL As DETAILTOTALDataTable
    
    Private tableBINS As BINSDataTable
    
    ''' <summary>
    ''' Cached BINORDER relation, re-read by InitVars and Nothing if the current schema has no
    ''' relation of that name.
    ''' </summary>
    Private relationBINORDER As Global.System.Data.DataRelation
    
    ''' <summary>
    ''' Backing field for SchemaSerializationMode; IncludeSchema makes ReadXmlSerializable rebuild
    ''' the tables from the schema carried in the XML.
    ''' </summary>
    Private _schemaSerializationMode As Global.System.Data.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub New()
        MyBase.New
        ' BeginInit and EndInit bracket schema construction, so the DataSet treats the tables and
        ' relation added by InitClass as one initialization.
        Me.BeginInit
        Me.InitClass
        ' One handler covers both collections: removing either a table or a relation runs InitVars
        ' so no cached field keeps pointing at a removed object.
        Dim schemaChangedHandler As Global.System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
        AddHandler MyBase.Tables.CollectionChanged, schemaChangedHandler
        AddHandler MyBase.Relations.CollectionChanged, schemaChangedHandler
        Me.EndInit
        ' Runs after EndInit because the expression on DETAILTOTAL.ORD uses Parent, which needs
        ' the BINORDER relation already in place.
        Me.InitExpressions
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public ReadOnly Property TRANS() As TRANSDataTable
        Get
            Return Me.tableTRANS
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public ReadOnly Property DETAIL() As DETAILDataTable
        Get
            Return Me.tableDETAIL
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public ReadOnly Property LINES() As LINESDataTable
        Get
            Return Me.tableLINES
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public ReadOnly Property Sites() As SitesDataTable
        Get
            Return Me.tableSites
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public ReadOnly Property DETAILTOTAL() As DETAILTOTALDataTable
        Get
            Return Me.tableDETAILTOTAL
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public ReadOnly Property BINS() As BINSDataTable
        Get
            Return Me.tableBINS
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Overrides Property SchemaSerializationMode() As Global.System.Data.SchemaSerializationMode
        Get
            Return Me._schemaSerializationMode
        End Get
        Set
            Me._schemaSerializationMode = value
        End Set
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Shadows ReadOnly Property Tables() As Global.System.Data.DataTableCollection
        Get
            Return MyBase.Tables
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Shadows ReadOnly Property Relations() As Global.System.Data.DataRelationCollection
        Get
            Return MyBase.Relations
        End Get
    End Property
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Sub InitializeDerivedDataSet()
        ' Rebuilds the schema with InitClass only; unlike the public constructor it attaches no
        ' SchemaChanged handler and does not call InitExpressions.
        Me.BeginInit
        Me.InitClass
        Me.EndInit
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Overrides Function Clone() As Global.System.Data.DataSet
        ' The base Clone copies the schema into a new ScanData, but its cached fields are not
        ' bound to the copied tables, so InitVars binds them.
        Dim cln As ScanData = CType(MyBase.Clone,ScanData)
        cln.InitVars
        ' Reapplies the ORD expression and copies the serialization mode so the clone computes and
        ' serializes the same way as this instance.
        cln.InitExpressions
        cln.SchemaSerializationMode = Me.SchemaSerializationMode
        Return cln
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Function ShouldSerializeTables() As Boolean
        ' Returning False from the ShouldSerialize pattern tells component-model serializers not
        ' to persist Tables or Relations as properties.
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Function ShouldSerializeRelations() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Sub ReadXmlSerializable(ByVal reader As Global.System.Xml.XmlReader)
        ' When the XML carries its own schema, that schema replaces this one: Reset empties the
        ' DataSet, and the XML is read into a plain DataSet first.
        If (Me.DetermineSchemaSerializationMode(reader) = Global.System.Data.SchemaSerializationMode.IncludeSchema) Then
            Me.Reset
            Dim ds As Global.System.Data.DataSet = New Global.System.Data.DataSet
            ds.ReadXml(reader)
            ' Each known table name found in the XML gets a typed wrapper; the wrapper constructor
            ' copies only table-level settings, so it starts without columns and a table missing
            ' from the XML stays missing.
            If (Not (ds.Tables("TRANS")) Is Nothing) Then
                MyBase.Tables.Add(New TRANSDataTable(ds.Tables("TRANS")))
            End If
            If (Not (ds.Tables("DETAIL")) Is Nothing) Then
                MyBase.Tables.Add(New DETAILDataTable(ds.Tables("DETAIL")))
            End If
            If (Not (ds.Tables("LINES")) Is Nothing) Then
                MyBase.Tables.Add(New LINESDataTable(ds.Tables("LINES")))
            End If
            If (Not (ds.Tables("SITES")) Is Nothing) Then
                MyBase.Tables.Add(New SitesDataTable(ds.Tables("SITES")))
            End If
            If (Not (ds.Tables("DETAILTOTAL")) Is Nothing) Then
                MyBase.Tables.Add(New DETAILTOTALDataTable(ds.Tables("DETAILTOTAL")))
            End If
            If (Not (ds.Tables("BINS")) Is Nothing) Then
                MyBase.Tables.Add(New BINSDataTable(ds.Tables("BINS")))
            End If
            ' Dataset-level settings are copied from the XML's DataSet before Merge, so
            ' EnforceConstraints and CaseSensitive apply while the rows arrive.
            Me.DataSetName = ds.DataSetName
            Me.Prefix = ds.Prefix
            Me.Namespace = ds.Namespace
            Me.Locale = ds.Locale
            Me.CaseSensitive = ds.CaseSensitive
            Me.EnforceConstraints = ds.EnforceConstraints
            ' MissingSchemaAction.Add lets Merge create the columns the empty typed tables lack
            ' and then copy the rows, with preserveChanges False.
            Me.Merge(ds, false, Global.System.Data.MissingSchemaAction.Add)
            ' Binds the cached fields to the tables just added and their new columns.
            Me.InitVars
        Else
            ' Without an inline schema the XML is read into the existing typed schema, then the
            ' cached fields are rebound.
            Me.ReadXml(reader)
            Me.InitVars
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Function GetSchemaSerializable() As Global.System.Xml.Schema.XmlSchema
        ' Writes the schema to memory and reads it back as an XmlSchema; without resetting
        ' Position to 0 the reader would start at the end of the stream and read nothing.
        Dim stream As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream
        Me.WriteXmlSchema(New Global.System.Xml.XmlTextWriter(stream, Nothing))
        stream.Position = 0
        Return Global.System.Xml.Schema.XmlSchema.Read(New Global.System.Xml.XmlTextReader(stream), Nothing)
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Overloads Sub InitVars()
        ' Default form rebinds both the table fields and each table's column fields.
        Me.InitVars(true)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Overloads Sub InitVars(ByVal initTable As Boolean)
        ' Looks each table up by name; a table absent from the collection leaves its field Nothing
        ' and skips the column rebinding.
        Me.tableTRANS = CType(MyBase.Tables("TRANS"),TRANSDataTable)
        If (initTable = true) Then
            If (Not (Me.tableTRANS) Is Nothing) Then
                Me.tableTRANS.InitVars
            End If
        End If
        Me.tableDETAIL = CType(MyBase.Tables("DETAIL"),DETAILDataTable)
        If (initTable = true) Then
            If (Not (Me.tableDETAIL) Is Nothing) Then
                Me.tableDETAIL.InitVars
            End If
        End If
        Me.tableLINES = CType(MyBase.Tables("LINES"),LINESDataTable)
        If (initTable = true) Then
            If (Not (Me.tableLINES) Is Nothing) Then
                Me.tableLINES.InitVars
            End If
        End If
        Me.tableSites = CType(MyBase.Tables("SITES"),SitesDataTable)
        If (initTable = true) Then
            If (Not (Me.tableSites) Is Nothing) Then
                Me.tableSites.InitVars
            End If
        End If
        Me.tableDETAILTOTAL = CType(MyBase.Tables("DETAILTOTAL"),DETAILTOTALDataTable)
        If (initTable = true) Then
            If (Not (Me.tableDETAILTOTAL) Is Nothing) Then
                Me.tableDETAILTOTAL.InitVars
            End If
        End If
        Me.tableBINS = CType(MyBase.Tables("BINS"),BINSDataTable)
        If (initTable = true) Then
            If (Not (Me.tableBINS) Is Nothing) Then
                Me.tableBINS.InitVars
            End If
        End If
        ' Returns Nothing when no relation named BINORDER is present.
        Me.relationBINORDER = Me.Relations("BINORDER")
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Sub InitClass()
        Me.DataSetName = "ScanData"
        Me.Prefix = ""
        ' This namespace becomes the fixed namespace in the schema types built by
        ' GetTypedDataSetSchema and GetTypedTableSchema.
        Me.Namespace = "http://tempuri.org/ScanData.xsd"
        ' With constraints enforced, adding a TRANS row with a duplicate TXNID, REFN or FILENAME
        ' throws at once.
        Me.EnforceConstraints = true
        Me.SchemaSerializationMode = Global.System.Data.SchemaSerializationMode.IncludeSchema
        Me.tableTRANS = New TRANSDataTable
        MyBase.Tables.Add(Me.tableTRANS)
        Me.tableDETAIL = New DETAILDataTable
        MyBase.Tables.Add(Me.tableDETAIL)
        Me.tableLINES = New LINESDataTable
        MyBase.Tables.Add(Me.tableLINES)
        Me.tableSites = New SitesDataTable
        MyBase.Tables.Add(Me.tableSites)
        ' DETAILTOTAL is the only table built through a constructor that takes an argument.
        Me.tableDETAILTOTAL = New DETAILTOTALDataTable(false)
        MyBase.Tables.Add(Me.tableDETAILTOTAL)
        Me.tableBINS = New BINSDataTable
        MyBase.Tables.Add(Me.tableBINS)
        ' Links BINS.BIN as parent to DETAILTOTAL.BIN as child; createConstraints False adds no
        ' unique or foreign key constraint, so a DETAILTOTAL row may hold a BIN value with no
        ' matching BINS row.
        Me.relationBINORDER = New Global.System.Data.DataRelation("BINORDER", New Global.System.Data.DataColumn() {Me.tableBINS.BINColumn}, New Global.System.Data.DataColumn() {Me.tableDETAILTOTAL.BINColumn}, false)
        Me.Relations.Add(Me.relationBINORDER)
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function ShouldSerializeTRANS() As Boolean
        ' These private ShouldSerialize functions follow the component-model naming pattern for
        ' each table property and keep the tables from being persisted as properties.
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function ShouldSerializeDETAIL() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function ShouldSerializeLINES() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function ShouldSerializeSites() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function ShouldSerializeDETAILTOTAL() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Function ShouldSerializeBINS() As Boolean
        Return false
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Sub SchemaChanged(ByVal sender As Object, ByVal e As Global.System.ComponentModel.CollectionChangeEventArgs)
        ' Only removals trigger rebinding; additions leave the cached fields unchanged.
        If (e.Action = Global.System.ComponentModel.CollectionChangeAction.Remove) Then
            Me.InitVars
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Shared Function GetTypedDataSetSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
        ' A new instance is built only to obtain the namespace and full schema of this type.
        Dim ds As ScanData = New ScanData
        Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType
        Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence
        ' The returned complex type allows any element in the DataSet's namespace.
        Dim any As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny
        any.Namespace = ds.Namespace
        sequence.Items.Add(any)
        type.Particle = sequence
        Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
        ' Adds the DataSet schema to the set unless one with the same target namespace and
        ' byte-identical serialized form is already there.
        If xs.Contains(dsSchema.TargetNamespace) Then
            Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream
            Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream
            Try 
                Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                ' s1 holds this schema serialized once; s2 is cleared and refilled for each
                ' existing schema in the same namespace.
                dsSchema.Write(s1)
                Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                Do While schemas.MoveNext
                    schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                    s2.SetLength(0)
                    schema.Write(s2)
                    ' Schemas of different serialized length are skipped without comparing bytes;
                    ' equal lengths are rewound and compared.
                    If (s1.Length = s2.Length) Then
                        s1.Position = 0
                        s2.Position = 0
                        
                        ' Reads both streams one byte at a time, stopping at the first pair of
                        ' differing bytes or at the end of s1.
                        Do While ((s1.Position <> s1.Length)  _
                                    AndAlso (s1.ReadByte = s2.ReadByte))
                            
                            
                        Loop
                        ' When s1 was read to its end the schema counts as already present, so the
                        ' type is returned without adding a duplicate.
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
        ' Reached when no matching schema was found, including when the namespace is new to the
        ' set.
        xs.Add(dsSchema)
        Return type
    End Function
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Private Sub InitExpressions()
        ' The child row's ORD comes from its BINORDER parent: a DETAILTOTAL row with BIN "A1"
        ' whose BINS row has ORD 5 gets 5, and a row with no BINS parent, or a parent with null
        ' ORD, gets 0.
        Me.DETAILTOTAL.ORDColumn.Expression = "IsNull(Parent.ORD,0)"
    End Sub

    ''' <summary>
    ''' Shared, so one directory string is seen by every ScanData instance.
    ''' </summary>
    Public Shared Property DataDir() As String
        Get
            Return m_dd
        End Get
        Set(ByVal value As String)
            m_dd = value
        End Set
    End Property
    Private Shared m_dd As String

    Private Const DEFAULTUNIT As String = "ea"

    ''' <summary>
    ''' Callers outside the class can read this Shared mode but not set it.
    ''' </summary>
    Public Shared ReadOnly Property LIMode() As LineItemDetailType
        Get
            Return m_litype
        End Get
    End Property
    Private Shared m_litype As LineItemDetailType

    ''' <summary>
    ''' Shared current TRANS row, one for the whole process; holding a row reference does not keep
    ''' the row in its table.
    ''' </summary>
    Public Shared Property CurRow() As TRANSRow
        Get
            Return m_cr
        End Get
        Set(ByVal value As TRANSRow)
            m_cr = value
        End Set
    End Property
    Private Shared m_cr As TRANSRow = Nothing 'supports delete in closing LineType detail form

    Private Shared m_loading As Boolean = False
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Partial Public Class TRANSDataTable
        Inherits Global.System.Data.DataTable
        Implements Global.System.Collections.IEnumerable
        
        ''' <summary>
        ''' Column fields are set by InitClass for a new table and re-read by InitVars after Clone
        ''' or an XML read.
        ''' </summary>
        Private columnTXNID As Global.System.Data.DataColumn
        
        Private columnREFN As Global.System.Data.DataColumn
        
        Private columnWHO As Global.System.Data.DataColumn
        
        Private columnTDATE As Global.System.Data.DataColumn
        
        Private columnSTATUS As Global.System.Data.DataColumn
        
        Private columnMODE As Global.System.Data.DataColumn
        
        Private columnQTYPAT As Global.System.Data.DataColumn
        
        Private columnFILENAME As Global.System.Data.DataColumn
        
        Private columnMARK As Global.System.Data.DataColumn
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overridable Function GetEnumerator() As Global.System.Collections.IEnumerator Implements Global.System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            MyBase.New
            ' TableName must be TRANS, since ScanData.InitVars and ReadXmlSerializable find this
            ' table by that name.
            Me.TableName = "TRANS"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New
            Me.TableName = table.TableName
            ' CaseSensitive, Locale and Namespace are copied only where the source table differs
            ' from its DataSet, so otherwise the wrapper keeps inheriting them from the DataSet it
            ' joins.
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
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property TXNIDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTXNID
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property REFNColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnREFN
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property WHOColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnWHO
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property TDATEColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnTDATE
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property STATUSColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSTATUS
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property MODEColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnMODE
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property QTYPATColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnQTYPAT
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property FILENAMEColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnFILENAME
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property MARKColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnMARK
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As TRANSRow
            Get
                Return CType(Me.Rows(index),TRANSRow)
            End Get
        End Property
        
        Public Event TRANSRowChanging As TRANSRowChangeEventHandler
        
        Public Event TRANSRowChanged As TRANSRowChangeEventHandler
        
        Public Event TRANSRowDeleting As TRANSRowChangeEventHandler
        
        Public Event TRANSRowDeleted As TRANSRowChangeEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Sub AddTRANSRow(ByVal row As TRANSRow)
            Me.Rows.Add(row)
        End Sub
        
        ''' <summary>
        ''' Builds and adds a row in one call.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Function AddTRANSRow(ByVal TXNID As String, ByVal REFN As String, ByVal WHO As String, ByVal TDATE As String, ByVal STATUS As String, ByVal MODE As Short, ByVal QTYPAT As String, ByVal FILENAME As String, ByVal MARK As Boolean) As TRANSRow
            Dim rowTRANSRow As TRANSRow = CType(Me.NewRow,TRANSRow)
            ' Values are matched to columns by position, so this order must stay the same as the
            ' Columns.Add order in InitClass.
            Dim columnValuesArray() As Object = New Object() {TXNID, REFN, WHO, TDATE, STATUS, MODE, QTYPAT, FILENAME, MARK}
            rowTRANSRow.ItemArray = columnValuesArray
            ' Constraints are checked here, so a duplicate TXNID, REFN or FILENAME throws and the
            ' row is not added.
            Me.Rows.Add(rowTRANSRow)
            Return rowTRANSRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function FindByTXNID(ByVal TXNID As String) As TRANSRow
            Return CType(Me.Rows.Find(New Object() {TXNID}),TRANSRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As TRANSDataTable = CType(MyBase.Clone,TRANSDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New TRANSDataTable
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub InitVars()
            Me.columnTXNID = MyBase.Columns("TXNID")
            Me.columnREFN = MyBase.Columns("REFN")
            Me.columnWHO = MyBase.Columns("WHO")
            Me.columnTDATE = MyBase.Columns("TDATE")
            Me.columnSTATUS = MyBase.Columns("STATUS")
            Me.columnMODE = MyBase.Columns("MODE")
            Me.columnQTYPAT = MyBase.Columns("QTYPAT")
            Me.columnFILENAME = MyBase.Columns("FILENAME")
            Me.columnMARK = MyBase.Columns("MARK")
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Private Sub InitClass()
            ' Columns are added in the order AddTRANSRow relies on; MODE is Short and MARK is
            ' Boolean, all others are String.
            Me.columnTXNID = New Global.System.Data.DataColumn("TXNID", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTXNID)
            Me.columnREFN = New Global.System.Data.DataColumn("REFN", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnREFN)
            Me.columnWHO = New Global.System.Data.DataColumn("WHO", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnWHO)
            Me.columnTDATE = New Global.System.Data.DataColumn("TDATE", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnTDATE)
            Me.columnSTATUS = New Global.System.Data.DataColumn("STATUS", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSTATUS)
            Me.columnMODE = New Global.System.Data.DataColumn("MODE", GetType(Short), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMODE)
            Me.columnQTYPAT = New Global.System.Data.DataColumn("QTYPAT", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnQTYPAT)
            Me.columnFILENAME = New Global.System.Data.DataColumn("FILENAME", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnFILENAME)
            Me.columnMARK = New Global.System.Data.DataColumn("MARK", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnMARK)
            ' FILENAME and REFN each get a unique constraint; Constraint1 is marked as primary
            ' key, making TXNID the key FindByTXNID searches.
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("TRANSKey2", New Global.System.Data.DataColumn() {Me.columnFILENAME}, false))
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnTXNID}, true))
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("TRANSKey1", New Global.System.Data.DataColumn() {Me.columnREFN}, false))
            ' TXNID must be non-null and at most 40 characters; a longer string throws when
            ' assigned.
            Me.columnTXNID.AllowDBNull = false
            Me.columnTXNID.Unique = true
            Me.columnTXNID.MaxLength = 40
            ' REFN is unique and limited to 26 characters but, unlike TXNID and FILENAME, is not
            ' required.
            Me.columnREFN.Unique = true
            Me.columnREFN.MaxLength = 26
            Me.columnWHO.MaxLength = 210
            Me.columnSTATUS.MaxLength = 20
            Me.columnQTYPAT.MaxLength = 20
            Me.columnFILENAME.AllowDBNull = false
            Me.columnFILENAME.Unique = true
            ' Case-sensitive comparison makes values such as "abc" and "ABC" distinct keys, and
            ' Select filters compare with case too.
            Me.CaseSensitive = true
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function NewTRANSRow() As TRANSRow
            Return CType(Me.NewRow,TRANSRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New TRANSRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(TRANSRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent TRANSRowChanged(Me, New TRANSRowChangeEvent(CType(e.Row,TRANSRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent TRANSRowChanging(Me, New TRANSRowChangeEvent(CType(e.Row,TRANSRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent TRANSRowDeleted(Me, New TRANSRowChangeEvent(CType(e.Row,TRANSRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent TRANSRowDeleting(Me, New TRANSRowChangeEvent(CType(e.Row,TRANSRow), e.Action))
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub RemoveTRANSRow(ByVal row As TRANSRow)
            Me.Rows.Remove(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence
            Dim ds As ScanData = New ScanData
            Dim any1 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            ' The schema section is optional and may repeat; the diffgram section must occur at
            ' least once.
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "TRANSDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
            ' Adds the full DataSet schema to the set unless a byte-identical schema with the same
            ' target namespace is already there, comparing lengths first and then bytes as
            ' GetTypedDataSetSchema does.
            If xs.Contains(dsSchema.TargetNamespace) Then
                Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream
                Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream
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
            xs.Add(dsSchema)
            Return type
        End Function

        ''' <summary>
        ''' Resets MARK to False on every row, deleted rows included; together with DeleteUnmarked,
        ''' a row is deleted if its MARK is not set back to True between the two calls.
        ''' </summary>
        Private Sub ClearMark()
            Dim i As Integer
            For i = 0 To Rows.Count - 1
                CType(Rows(i), TRANSRow).MARK = False
            Next

        End Sub
        ''' <summary>
        ''' Select returns an array, so deleting while looping does not change the sequence being
        ''' walked; Delete removes rows added since the last AcceptChanges outright and marks other
        ''' rows as Deleted.
        ''' </summary>
        Private Sub DeleteUnmarked()
            Dim r As DataRow
            For Each r In Me.Select("MARK = FALSE") 'NOTE - boolean values in filter statements should be expressed 'FALSE' or FALSE, NOT as TRUE/False zero/non-zero
                r.Delete()
            Next
        End Sub
    End Class
    
End Class
