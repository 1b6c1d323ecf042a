' Defines two typed in-memory tables: LINESDataTable holds scan counts for an item, keyed by NAME,
' VALUE, SITE and BIN, and SitesDataTable holds one row per site, keyed by SITE. LINESDataTable
' adds lookups by item, site and bin (Save, Delete, HasQty, SumQty), each built as a
' DataTable.Select filter string with single quotes doubled. Its own handlers turn row additions,
' row deletions and edits of the CNT column into one parameterless LICntChanged event. While the
' shared ScanData.m_loading flag is set, only the CNT-edit path is silenced. Each table's column
' fields are set by InitClass when it is built and must be rebound by InitVars after Clone.
Option Strict Off
Option Explicit On

Partial Public Class ScanData
    Inherits Global.System.Data.DataSet
    
    Partial Public Class LINESDataTable
        Inherits Global.System.Data.DataTable
        Implements Global.System.Collections.IEnumerable
        
        ''' <summary>
        ''' Copies name, prefix and minimum capacity from the source table. Case sensitivity, locale
        ''' and namespace are copied only when they differ from the source's DataSet, so values it
        ''' merely inherits stay inherited. The source table must belong to a DataSet, because that
        ''' DataSet's settings are read.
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
        ''' The column accessors return the fields set by InitClass or InitVars. A field stays
        ''' Nothing if InitVars finds no column with that name.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property NAMEColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNAME
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property VALUEColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnVALUE
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property CNTColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCNT
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property SITEColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSITE
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property BINColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBIN
            End Get
        End Property
        
        ''' <summary>
        ''' Rows.Count also counts rows marked Deleted until AcceptChanges is called, so this can
        ''' exceed the number of rows that Select returns.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        ''' <summary>
        ''' An index outside 0 to Count - 1 throws from the Rows collection.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As LINESRow
            Get
                Return CType(Me.Rows(index),LINESRow)
            End Get
        End Property
        
        ''' <summary>
        ''' The row must have been made by this table, for example through NewLINESRow. Adding it
        ''' still enforces Constraint1 and the non-null rules.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Sub AddLINESRow(ByVal row As LINESRow)
            Me.Rows.Add(row)
        End Sub
        
        ''' <summary>
        ''' The array order NAME, VALUE, CNT, SITE, BIN must match the column order in InitClass.
        ''' Adding ("A", "1", 2, "S1", "B1") twice throws a ConstraintException, because CNT is not
        ''' part of the key. A NAME longer than 50 characters is rejected.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Function AddLINESRow(ByVal NAME As String, ByVal VALUE As String, ByVal CNT As Decimal, ByVal SITE As String, ByVal BIN As String) As LINESRow
            Dim rowLINESRow As LINESRow = CType(Me.NewRow,LINESRow)
            Dim columnValuesArray() As Object = New Object() {NAME, VALUE, CNT, SITE, BIN}
            rowLINESRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowLINESRow)
            Return rowLINESRow
        End Function
        
        ''' <summary>
        ''' Rows.Find uses the primary key that Constraint1 sets up, so the values must come in key
        ''' order NAME, VALUE, SITE, BIN. It returns Nothing when no row matches.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function FindByNAMEVALUESITEBIN(ByVal NAME As String, ByVal VALUE As String, ByVal SITE As String, ByVal BIN As String) As LINESRow
            Return CType(Me.Rows.Find(New Object() {NAME, VALUE, SITE, BIN}),LINESRow)
        End Function
        
        ''' <summary>
        ''' The base Clone builds the copy through CreateInstance and copies the schema, but the
        ''' copy's column fields are still unset. InitVars rebinds them by column name, so the
        ''' column properties work on the clone.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As LINESDataTable = CType(MyBase.Clone,LINESDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New LINESDataTable()
        End Function
        
        ''' <summary>
        ''' Looks up existing columns by name instead of creating them. This is used after the
        ''' schema was copied from elsewhere.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub InitVars()
            Me.columnNAME = MyBase.Columns("NAME")
            Me.columnVALUE = MyBase.Columns("VALUE")
            Me.columnCNT = MyBase.Columns("CNT")
            Me.columnSITE = MyBase.Columns("SITE")
            Me.columnBIN = MyBase.Columns("BIN")
        End Sub
        
        ''' <summary>
        ''' Creates the five columns in the order AddLINESRow relies on. It then makes NAME, VALUE,
        ''' SITE and BIN together the primary key. CNT and BIN are non-null but have no length
        ''' limit.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Private Sub InitClass()
            Me.columnNAME = New Global.System.Data.DataColumn("NAME", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNAME)
            Me.columnVALUE = New Global.System.Data.DataColumn("VALUE", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnVALUE)
            Me.columnCNT = New Global.System.Data.DataColumn("CNT", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCNT)
            Me.columnSITE = New Global.System.Data.DataColumn("SITE", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSITE)
            Me.columnBIN = New Global.System.Data.DataColumn("BIN", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBIN)
            ' The final True makes this unique constraint the primary key. Because CNT is left
            ' out, a second count for the same name, value, site and bin must be an edit of the
            ' existing row, not a new row.
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnNAME, Me.columnVALUE, Me.columnSITE, Me.columnBIN}, true))
            Me.columnNAME.AllowDBNull = false
            Me.columnNAME.MaxLength = 50
            Me.columnVALUE.AllowDBNull = false
            Me.columnVALUE.MaxLength = 40
            Me.columnCNT.AllowDBNull = false
            Me.columnSITE.AllowDBNull = false
            Me.columnSITE.MaxLength = 50
            Me.columnBIN.AllowDBNull = false
        End Sub
        
        ''' <summary>
        ''' Returns a detached row. All five columns must be filled before AddLINESRow, since none
        ''' of them allows DBNull and none has a default value.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function NewLINESRow() As LINESRow
            Return CType(Me.NewRow,LINESRow)
        End Function
        
        ''' <summary>
        ''' Makes NewRow produce LINESRow instances, which the casts in this class depend on.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New LINESRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(LINESRow)
        End Function
        
        ''' <summary>
        ''' The base handler runs first. The typed event is then raised only when its backing
        ''' delegate has handlers, with the row cast to LINESRow and the original action passed
        ''' through.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.LINESRowChangedEvent) Is Nothing) Then
                RaiseEvent LINESRowChanged(Me, New LINESRowChangeEvent(CType(e.Row,LINESRow), e.Action))
            End If
        End Sub
        
        ''' <summary>
        ''' Same pattern as OnRowChanged, raised before the change is applied.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.LINESRowChangingEvent) Is Nothing) Then
                RaiseEvent LINESRowChanging(Me, New LINESRowChangeEvent(CType(e.Row,LINESRow), e.Action))
            End If
        End Sub
        
        ''' <summary>
        ''' Same pattern, raised after a row is deleted.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.LINESRowDeletedEvent) Is Nothing) Then
                RaiseEvent LINESRowDeleted(Me, New LINESRowChangeEvent(CType(e.Row,LINESRow), e.Action))
            End If
        End Sub
        
        ''' <summary>
        ''' Same pattern, raised before a row is deleted.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.LINESRowDeletingEvent) Is Nothing) Then
                RaiseEvent LINESRowDeleting(Me, New LINESRowChangeEvent(CType(e.Row,LINESRow), e.Action))
            End If
        End Sub
        
        ''' <summary>
        ''' Rows.Remove takes the row out of the collection immediately, unlike Delete below, which
        ''' leaves added-then-saved rows marked Deleted.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub RemoveLINESRow(ByVal row As LINESRow)
            Me.Rows.Remove(row)
        End Sub
        
        ''' <summary>
        ''' Serves as the XML schema provider for this table type. It returns a complex type that
        ''' allows any XSD elements followed by at least one diffgram element, and has fixed
        ''' namespace and tableTypeName attributes. As a side effect, it adds the DataSet's own
        ''' schema to xs, unless an identical one is already there.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
            Dim ds As ScanData = New ScanData()
            Dim any1 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            ' Decimal.MaxValue is how XmlSchemaAny expresses an unbounded maxOccurs.
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = Global.System.Xml.Schema.XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As Global.System.Xml.Schema.XmlSchemaAttribute = New Global.System.Xml.Schema.XmlSchemaAttribute()
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "LINESDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
            ' Finds out whether a byte-identical schema is already registered under the same
            ' target namespace. Both schemas are written to memory streams and compared, first by
            ' length and then byte by byte. The first exact match returns early without adding
            ' anything.
            If xs.Contains(dsSchema.TargetNamespace) Then
                Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Try 
                    Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                    dsSchema.Write(s1)
                    Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                    Do While schemas.MoveNext
                        schema = CType(schemas.Current,Global.System.Xml.Schema.XmlSchema)
                        ' Empties s2 so each candidate schema is written into the stream from the
                        ' start.
                        s2.SetLength(0)
                        schema.Write(s2)
                        If (s1.Length = s2.Length) Then
                            s1.Position = 0
                            s2.Position = 0
                            
                            ' Reads one byte from each stream in step. The loop stops at the end
                            ' of s1 or at the first byte that differs, so Position reaching Length
                            ' means every byte matched.
                            Do While ((s1.Position <> s1.Length)  _
                                        AndAlso (s1.ReadByte = s2.ReadByte))
                                
                                
                            Loop
                            If (s1.Position = s1.Length) Then
                                Return type
                            End If
                        End If
                        
                    Loop
                Finally
                    ' Runs on both the early return and on exceptions, so both streams are always
                    ' closed.
                    If (Not (s1) Is Nothing) Then
                        s1.Close
                    End If
                    If (Not (s2) Is Nothing) Then
                        s2.Close
                    End If
                End Try
            End If
            ' Reached when xs has no schema for that namespace or none of them matches byte for
            ' byte.
            xs.Add(dsSchema)
            Return type
        End Function
        
        ''' <summary>
        ''' Appends each matching row's Save output to sb. Rows match on item name and site, and
        ''' also on bin when a bin is given. Select returns only current rows, so deleted rows are
        ''' skipped. For item "A'1", an empty site and bin "B", the filter becomes NAME = 'A''1' AND
        ''' SITE = '' AND Bin = 'B'. The item must not be Nothing, because Replace is called on it.
        ''' </summary>
        Public Sub Save(ByVal sb As Global.System.Text.StringBuilder, ByVal item As String, ByVal site As String, ByVal bin As String)
            Dim binFilter As String = String.Empty
            If Not String.IsNullOrEmpty(bin) Then
                binFilter = " AND Bin = '" & bin.Replace("'", "''") & "'"
            End If

            ' An empty or Nothing site matches only rows whose SITE is the empty string. SITE
            ' never holds DBNull, so no other case arises.
            If String.IsNullOrEmpty(site) Then
                For Each line As LINESRow In Me.Select("NAME = '" & item.Replace("'", "''") & "' AND SITE = ''" & binFilter)
                    line.Save(sb)
                Next
            Else
                For Each line As LINESRow In Me.Select("NAME = '" & item.Replace("'", "''") & "' AND SITE = '" & site.Replace("'", "''") & "'" & binFilter)
                    line.Save(sb)
                Next
            End If
        End Sub

        Public Sub Delete(ByVal item As String, ByVal site As String)
            ' With no site given, deletes the item's rows at every site. Otherwise it deletes only
            ' those at that site. Select returns an array, so calling Delete while looping does
            ' not disturb the enumeration. Each deletion raises LINESRowDeleted and so one
            ' LICntChanged.
            For Each line As System.Data.DataRow In If(String.IsNullOrEmpty(site), Me.Select("Name = '" & item.Replace("'", "''") & "'"), Me.Select("Name = '" & item.Replace("'", "''") & "' AND Site = '" & site.Replace("'", "''") & "'"))
                line.Delete()
            Next
        End Sub

        ''' <summary>
        ''' True when any current row for the name and site has a CNT other than 0 and 1. CNT values
        ''' of 2, 0.5 or -1 make it true; rows that all hold 1 give false. The site goes through the
        ''' Visual Basic Replace function and &amp; concatenation, so a Nothing site yields SITE =
        ''' ''. A Nothing name throws.
        ''' </summary>
        Public ReadOnly Property HasQty(ByVal Name As String, ByVal site As String) As Boolean
            Get
                Return Me.Select("Name = '" & Name.Replace("'", "''") & "' AND Site = '" & Replace(site, "'", "''") & "' AND CNT <> 0 AND CNT <> 1").Length > 0
            End Get
        End Property
        ''' <summary>
        ''' Adds up CNT over the current rows for the name and site, and over a single bin when one
        ''' is given. With rows of 2 in bin B1 and 3 in bin B2, an empty bin gives 5 and "B1" gives
        ''' 2. With no matching rows it returns 0, the value New Decimal starts with.
        ''' </summary>
        Public ReadOnly Property SumQty(ByVal Name As String, ByVal site As String, ByVal bin As String) As Decimal
            Get

                Dim sum As New Decimal
                Dim sqlQuery As String = "Name = '" & Name.Replace("'", "''") & "' AND Site = '" & Replace(site, "'", "''") & "'"

                If Not String.IsNullOrEmpty(bin) Then
                    sqlQuery += " AND Bin = '" & bin.Replace("'", "''") & "'"
                End If

                For Each line As LINESRow In Me.Select(sqlQuery)
                    sum += line.CNT
                Next

                Return sum
            End Get
        End Property


        ''' <summary>
        ''' Changes to columns other than CNT are ignored. The shared ScanData.m_loading flag
        ''' suppresses this path during loads, so filling CNT values then raises nothing here.
        ''' </summary>
        Private Sub LINESDataTable_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs) Handles Me.ColumnChanged
            If ScanData.m_loading Then Return
            If e.Column Is Me.CNTColumn Then RaiseEvent LICntChanged()
        End Sub


        ''' <summary>
        ''' Reacts only to additions; CNT edits are covered by the ColumnChanged handler, so one
        ''' edit gives one event. This path does not check m_loading, so rows added while loading
        ''' still raise LICntChanged.
        ''' </summary>
        Private Sub LINESDataTable_LINESRowChanged(ByVal sender As System.Object, ByVal e As LINESRowChangeEvent) Handles Me.LINESRowChanged
            If e.Action = DataRowAction.Add Then
                RaiseEvent LICntChanged()
            End If
        End Sub

        ''' <summary>
        ''' Raises LICntChanged once for each deleted row.
        ''' </summary>
        Private Sub LINESDataTable_LINESRowDeleted(ByVal sender As System.Object, ByVal e As LINESRowChangeEvent) Handles Me.LINESRowDeleted
            If e.Action = DataRowAction.Delete Then
                RaiseEvent LICntChanged()
            End If
        End Sub

        ''' <summary>
        ''' The event carries no data, so listeners must query again, for example through SumQty, to
        ''' get the new totals.
        ''' </summary>
        Public Delegate Sub LICntChangedEventHandler()
    End Class
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Partial Public Class SitesDataTable
        Inherits Global.System.Data.DataTable
        Implements Global.System.Collections.IEnumerable
        
        ''' <summary>
        ''' Set by InitClass when the table is built and rebound by InitVars after Clone. columnName
        ''' maps to the column called "NAME".
        ''' </summary>
        Private columnSITE As Global.System.Data.DataColumn
        
        Private columnName As Global.System.Data.DataColumn
        
        Private columnONT As Global.System.Data.DataColumn
        
        Private columnORD As Global.System.Data.DataColumn
        
        ''' <summary>
        ''' Enumerates Rows as DataRow objects, including rows marked Deleted, whose field values
        ''' cannot be read.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overridable Function GetEnumerator() As Global.System.Collections.IEnumerator Implements Global.System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function
        
        ''' <summary>
        ''' InitClass runs between BeginInit and EndInit, which sets the table name SITES and builds
        ''' the columns and key.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            MyBase.New
            Me.TableName = "SITES"
            Me.BeginInit
            Me.InitClass
            Me.EndInit
        End Sub
        
        ''' <summary>
        ''' Same copy rules as the LINES constructor: case sensitivity, locale and namespace are
        ''' taken only where they differ from the source DataSet.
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
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property SITEColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSITE
            End Get
        End Property
        
        ''' <summary>
        ''' Exposes the column named "NAME" under the property name NameColumn.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property NameColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnName
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property ONTColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnONT
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property ORDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnORD
            End Get
        End Property
        
        ''' <summary>
        ''' Includes rows marked Deleted until AcceptChanges.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As SitesRow
            Get
                Return CType(Me.Rows(index),SitesRow)
            End Get
        End Property
        
        ''' <summary>
        ''' The four typed events are raised by the OnRow overrides below, and only when they have
        ''' handlers.
        ''' </summary>
        Public Event SitesRowChanging As SitesRowChangeEventHandler
        
        Public Event SitesRowChanged As SitesRowChangeEventHandler
        
        Public Event SitesRowDeleting As SitesRowChangeEventHandler
        
        Public Event SitesRowDeleted As SitesRowChangeEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Sub AddSitesRow(ByVal row As SitesRow)
            Me.Rows.Add(row)
        End Sub
        
        ''' <summary>
        ''' The values go in column order SITE, NAME, ONT, ORD. A duplicate or Nothing SITE is
        ''' rejected by the key constraint and the non-null rule.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Function AddSitesRow(ByVal SITE As String, ByVal Name As String, ByVal ONT As Boolean, ByVal ORD As Integer) As SitesRow
            Dim rowSitesRow As SitesRow = CType(Me.NewRow,SitesRow)
            Dim columnValuesArray() As Object = New Object() {SITE, Name, ONT, ORD}
            rowSitesRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowSitesRow)
            Return rowSitesRow
        End Function
        
        ''' <summary>
        ''' SITE is the single-column primary key. Returns Nothing when the site is absent.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function FindBySITE(ByVal SITE As String) As SitesRow
            Return CType(Me.Rows.Find(New Object() {SITE}),SitesRow)
        End Function
        
        ''' <summary>
        ''' InitVars rebinds the column fields of the schema copy made through CreateInstance.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As SitesDataTable = CType(MyBase.Clone,SitesDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New SitesDataTable()
        End Function
        
        ''' <summary>
        ''' Binds columnName to the column named "NAME", matching InitClass.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub InitVars()
            Me.columnSITE = MyBase.Columns("SITE")
            Me.columnName = MyBase.Columns("NAME")
            Me.columnONT = MyBase.Columns("ONT")
            Me.columnORD = MyBase.Columns("ORD")
        End Sub
        
        ''' <summary>
        ''' Only SITE is constrained: it is the unique, non-null primary key. NAME, ONT and ORD
        ''' allow DBNull and have no defaults. The extended properties only store naming metadata
        ''' with the table and its columns.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Private Sub InitClass()
            Me.columnSITE = New Global.System.Data.DataColumn("SITE", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSITE)
            Me.columnName = New Global.System.Data.DataColumn("NAME", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            Me.columnName.ExtendedProperties.Add("Generator_ColumnPropNameInRow", "Name")
            Me.columnName.ExtendedProperties.Add("Generator_ColumnPropNameInTable", "NameColumn")
            Me.columnName.ExtendedProperties.Add("Generator_ColumnVarNameInTable", "columnName")
            Me.columnName.ExtendedProperties.Add("Generator_UserColumnName", "NAME")
            MyBase.Columns.Add(Me.columnName)
            Me.columnONT = New Global.System.Data.DataColumn("ONT", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnONT)
            Me.columnORD = New Global.System.Data.DataColumn("ORD", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnORD)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnSITE}, true))
            Me.columnSITE.AllowDBNull = false
            Me.columnSITE.Unique = true
            Me.ExtendedProperties.Add("Generator_RowClassName", "SitesRow")
            Me.ExtendedProperties.Add("Generator_RowEvArgName", "SitesRowChangeEvent")
            Me.ExtendedProperties.Add("Generator_RowEvHandlerName", "SitesRowChangeEventHandler")
            Me.ExtendedProperties.Add("Generator_TableClassName", "SitesDataTable")
            Me.ExtendedProperties.Add("Generator_TablePropName", "Sites")
            Me.ExtendedProperties.Add("Generator_TableVarName", "tableSites")
            Me.ExtendedProperties.Add("Generator_UserTableName", "SITES")
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function NewSitesRow() As SitesRow
            Return CType(Me.NewRow,SitesRow)
        End Function
        
        ''' <summary>
        ''' Makes NewRow produce SitesRow instances, which the casts depend on.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New SitesRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(SitesRow)
        End Function
        
        ''' <summary>
        ''' The base handler runs first, then the typed event is raised when handled.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.SitesRowChangedEvent) Is Nothing) Then
                RaiseEvent SitesRowChanged(Me, New SitesRowChangeEvent(CType(e.Row,SitesRow), e.Action))
            End If
        End Sub
        
        ''' <summary>
        ''' Raised before the change is applied.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.SitesRowChangingEvent) Is Nothing) Then
                RaiseEvent SitesRowChanging(Me, New SitesRowChangeEvent(CType(e.Row,SitesRow), e.Action))
            End If
        End Sub
        
        ''' <summary>
        ''' Raised after a row is deleted.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.SitesRowDeletedEvent) Is Nothing) Then
                RaiseEvent SitesRowDeleted(Me, New SitesRowChangeEvent(CType(e.Row,SitesRow), e.Action))
            End If
        End Sub
        
        ''' <summary>
        ''' Raised before a row is deleted.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.SitesRowDeletingEvent) Is Nothing) Then
                RaiseEvent SitesRowDeleting(Me, New SitesRowChangeEvent(CType(e.Row,SitesRow), e.Action))
            End If
        End Sub
        
    End Class
    
End Class
