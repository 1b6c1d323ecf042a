Option Strict Off
Option Explicit On

Partial Public Class ScanData
    Inherits Global.System.Data.DataSet
    
    Partial Public Class SitesDataTable
        Inherits Global.System.Data.DataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub RemoveSitesRow(ByVal row As SitesRow)
            Me.Rows.Remove(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence
            Dim ds As ScanData = New ScanData
            Dim any1 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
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
            attribute2.FixedValue = "SitesDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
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
        
        Public Sub Fill()
            Me.Bins.BeginFill()
            Me.BeginLoadData()
            Me.ClearMark()
            
            Dim path = System.IO.Path.Combine(DataDir, "SITES.txt")
            If (System.IO.File.Exists(path)) Then
                Dim lines() As String = Nothing
                Dim fs As System.IO.StreamReader = Nothing
                Try
                    fs = New System.IO.StreamReader(path)
                    lines = Split(fs.ReadToEnd, vbCrLf)
                Catch ex As Exception
                End Try
                If Not (fs Is Nothing) Then fs.Close()
                Dim rowIndex As Integer = 0
                If Not (lines Is Nothing) Then
                    For Each line As String In lines
                        If Not String.IsNullOrEmpty(line) Then
                            Dim items() As String = line.Split(vbTab)
                            If items.Length >= 3 Then
                                Me.Bins.AddRow(items)
                            ElseIf (items.Length >= 2) Then
                                Dim sitesRow As SitesRow = Me.FindBySITE(items(0))
                                If (sitesRow Is Nothing) Then
                                    Me.AddSitesRow(items(0), items(1), True, rowIndex)
                                Else
                                    sitesRow.ORD = rowIndex
                                    sitesRow.ONT = True 'mark
                                    If (sitesRow.Name <> items(1)) Then sitesRow.Name = items(1)
                                End If
                                rowIndex += 1
                            End If
                        End If
                    Next
                End If
            End If
            Me.Bins.EndFill()
            Me.DeleteUnmarked()
            Me.EndLoadData()
            Me.AcceptChanges()
        End Sub
        
        Private Sub ClearMark()
            For i As Integer = 0 To Me.Rows.Count - 1 'mark
                CType(Me.Rows.Item(i), SitesRow).ONT = False
            Next
        End Sub
        
        Private Sub MarkAll() 'mark
            For i As Integer = 0 To Me.Rows.Count - 1 'mark
                CType(Me.Rows.Item(i), SitesRow).ONT = True
            Next
        End Sub
        
        Private Sub DeleteUnmarked() 'mark
            For Each row As DataRow In Me.Select("ONT = FALSE")
                row.Delete() 'mark
            Next
        End Sub
        
        Public Sub UpdateOnTxn(ByVal row As TRANSRow)
            Me.BeginLoadData()
            Me.ClearMark()
            Dim items() As String
            Dim sr As System.IO.StreamReader = Nothing
            Try
                sr = New System.IO.StreamReader(row.FILENAME)
                While (sr.Peek <> -1)
                    items = Split(sr.ReadLine, vbTab)
                    If (items(0).ToUpper = "DT") Then
                        If (items.Length < 11 OrElse String.IsNullOrEmpty(items(10))) Then
                            Me.MarkAll() 'mark
                            Exit While
                        End If
                        Try
                            Me.FindBySITE(items(10)).ONT = True
                        Catch ex As Exception
                        End Try
                    End If
                End While
            Catch ex As Exception
                Me.MarkAll() 'an unread file names no site, as a DT line without one
            Finally
                Try : sr.Close() : Catch ex As Exception : End Try
            End Try
            Me.EndLoadData()
            Me.AcceptChanges()
        End Sub
        
        Private ReadOnly Property Bins() As BINSDataTable
            Get
                Return CType(Me.DataSet, ScanData).BINS
            End Get
        End Property
        
        Public Function FindUnspecifiedSite() As SitesRow
            Dim rows() As SitesRow = Me.Select("Name = 'Unspecified Site'")
            If (rows.Length > 0) Then Return rows(0)
            Return Nothing
        End Function
    End Class
    
    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Partial Public Class DETAILTOTALDataTable
        Inherits Global.System.Data.DataTable
        Implements Global.System.Collections.IEnumerable
        
        Private columnNAME As Global.System.Data.DataColumn
        
        Private columnBAR As Global.System.Data.DataColumn
        
        Private columnDSC As Global.System.Data.DataColumn
        
        Private columnLOC As Global.System.Data.DataColumn
        
        Private columnQTY As Global.System.Data.DataColumn
        
        Private columnCNT As Global.System.Data.DataColumn
        
        Private columnSER As Global.System.Data.DataColumn
        
        Private columnLOT As Global.System.Data.DataColumn
        
        Private columnUNT As Global.System.Data.DataColumn
        
        Private columnSHRT As Global.System.Data.DataColumn
        
        Private columnUCNV As Global.System.Data.DataColumn
        
        Private columnBIN As Global.System.Data.DataColumn
        
        Private columnORD As Global.System.Data.DataColumn
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overridable Function GetEnumerator() As Global.System.Collections.IEnumerator Implements Global.System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New()
            Me.New(false)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New(ByVal initExpressions As Boolean)
            MyBase.New
            Me.TableName = "DETAILTOTAL"
            Me.BeginInit
            Me.InitClass
            If (initExpressions = true) Then
                Me.InitExpressions
            End If
            Me.EndInit
        End Sub
        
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
        Public ReadOnly Property NAMEColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNAME
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property BARColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBAR
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property DSCColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnDSC
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property LOCColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLOC
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property QTYColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnQTY
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property CNTColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnCNT
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property SERColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSER
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property LOTColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnLOT
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property UNTColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnUNT
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property SHRTColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSHRT
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property UCNVColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnUCNV
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property BINColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBIN
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property ORDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnORD
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Default ReadOnly Property Item(ByVal index As Integer) As DETAILTOTALRow
            Get
                Return CType(Me.Rows(index),DETAILTOTALRow)
            End Get
        End Property
        
        Public Event DETAILTOTALRowChanging As DETAILTOTALRowChangeEventHandler
        
        Public Event DETAILTOTALRowChanged As DETAILTOTALRowChangeEventHandler
        
        Public Event DETAILTOTALRowDeleting As DETAILTOTALRowChangeEventHandler
        
        Public Event DETAILTOTALRowDeleted As DETAILTOTALRowChangeEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Sub AddDETAILTOTALRow(ByVal row As DETAILTOTALRow)
            Me.Rows.Add(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Function AddDETAILTOTALRow(ByVal NAME As String, ByVal BAR As String, ByVal DSC As String, ByVal LOC As String, ByVal QTY As Decimal, ByVal CNT As Decimal, ByVal SER As Boolean, ByVal LOT As Boolean, ByVal UNT As String, ByVal SHRT As String, ByVal UCNV As Decimal, ByVal parentBINSRowByBINORDER As BINSRow, ByVal ORD As Integer) As DETAILTOTALRow
            Dim rowDETAILTOTALRow As DETAILTOTALRow = CType(Me.NewRow,DETAILTOTALRow)
            Dim columnValuesArray() As Object = New Object() {NAME, BAR, DSC, LOC, QTY, CNT, SER, LOT, UNT, SHRT, UCNV, Nothing, ORD}
            If (Not (parentBINSRowByBINORDER) Is Nothing) Then
                columnValuesArray(11) = parentBINSRowByBINORDER(0)
            End If
            rowDETAILTOTALRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowDETAILTOTALRow)
            Return rowDETAILTOTALRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overloads Function AddDETAILTOTALRow(ByVal NAME As String, ByVal BAR As String, ByVal DSC As String, ByVal LOC As String, ByVal QTY As Decimal, ByVal CNT As Decimal, ByVal SER As Boolean, ByVal LOT As Boolean, ByVal UNT As String, ByVal SHRT As String, ByVal UCNV As Decimal, ByVal parentBINSRowByBINORDER As BINSRow) As DETAILTOTALRow
            Dim rowDETAILTOTALRow As DETAILTOTALRow = CType(Me.NewRow,DETAILTOTALRow)
            Dim columnValuesArray() As Object = New Object() {NAME, BAR, DSC, LOC, QTY, CNT, SER, LOT, UNT, SHRT, UCNV, Nothing, Nothing}
            If (Not (parentBINSRowByBINORDER) Is Nothing) Then
                columnValuesArray(11) = parentBINSRowByBINORDER(0)
            End If
            rowDETAILTOTALRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowDETAILTOTALRow)
            Return rowDETAILTOTALRow
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function FindByNAMEBIN(ByVal NAME As String, ByVal BIN As String) As DETAILTOTALRow
            Return CType(Me.Rows.Find(New Object() {NAME, BIN}),DETAILTOTALRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As DETAILTOTALDataTable = CType(MyBase.Clone,DETAILTOTALDataTable)
            cln.InitVars
            Return cln
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New DETAILTOTALDataTable
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub InitVars()
            Me.columnNAME = MyBase.Columns("NAME")
            Me.columnBAR = MyBase.Columns("BAR")
            Me.columnDSC = MyBase.Columns("DSC")
            Me.columnLOC = MyBase.Columns("LOC")
            Me.columnQTY = MyBase.Columns("QTY")
            Me.columnCNT = MyBase.Columns("CNT")
            Me.columnSER = MyBase.Columns("SER")
            Me.columnLOT = MyBase.Columns("LOT")
            Me.columnUNT = MyBase.Columns("UNT")
            Me.columnSHRT = MyBase.Columns("SHRT")
            Me.columnUCNV = MyBase.Columns("UCNV")
            Me.columnBIN = MyBase.Columns("BIN")
            Me.columnORD = MyBase.Columns("ORD")
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Private Sub InitClass()
            Me.columnNAME = New Global.System.Data.DataColumn("NAME", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNAME)
            Me.columnBAR = New Global.System.Data.DataColumn("BAR", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBAR)
            Me.columnDSC = New Global.System.Data.DataColumn("DSC", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnDSC)
            Me.columnLOC = New Global.System.Data.DataColumn("LOC", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLOC)
            Me.columnQTY = New Global.System.Data.DataColumn("QTY", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnQTY)
            Me.columnCNT = New Global.System.Data.DataColumn("CNT", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnCNT)
            Me.columnSER = New Global.System.Data.DataColumn("SER", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSER)
            Me.columnLOT = New Global.System.Data.DataColumn("LOT", GetType(Boolean), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnLOT)
            Me.columnUNT = New Global.System.Data.DataColumn("UNT", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnUNT)
            Me.columnSHRT = New Global.System.Data.DataColumn("SHRT", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSHRT)
            Me.columnUCNV = New Global.System.Data.DataColumn("UCNV", GetType(Decimal), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnUCNV)
            Me.columnBIN = New Global.System.Data.DataColumn("BIN", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBIN)
            Me.columnORD = New Global.System.Data.DataColumn("ORD", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnORD)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnNAME, Me.columnBIN}, true))
            Me.columnNAME.AllowDBNull = false
            Me.columnNAME.MaxLength = 160
            Me.columnBAR.MaxLength = 160
            Me.columnDSC.MaxLength = 160
            Me.columnLOC.MaxLength = 160
            Me.columnUNT.MaxLength = 31
            Me.columnSHRT.MaxLength = 160
            Me.columnBIN.AllowDBNull = false
            Me.columnORD.ReadOnly = true
            Me.CaseSensitive = true
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function NewDETAILTOTALRow() As DETAILTOTALRow
            Return CType(Me.NewRow,DETAILTOTALRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New DETAILTOTALRow(builder)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(DETAILTOTALRow)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Private Sub InitExpressions()
            Me.ORDColumn.Expression = "IsNull(Parent.ORD,0)"
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.DETAILTOTALRowChangedEvent) Is Nothing) Then
                RaiseEvent DETAILTOTALRowChanged(Me, New DETAILTOTALRowChangeEvent(CType(e.Row,DETAILTOTALRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.DETAILTOTALRowChangingEvent) Is Nothing) Then
                RaiseEvent DETAILTOTALRowChanging(Me, New DETAILTOTALRowChangeEvent(CType(e.Row,DETAILTOTALRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.DETAILTOTALRowDeletedEvent) Is Nothing) Then
                RaiseEvent DETAILTOTALRowDeleted(Me, New DETAILTOTALRowChangeEvent(CType(e.Row,DETAILTOTALRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.DETAILTOTALRowDeletingEvent) Is Nothing) Then
                RaiseEvent DETAILTOTALRowDeleting(Me, New DETAILTOTALRowChangeEvent(CType(e.Row,DETAILTOTALRow), e.Action))
            End If
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub RemoveDETAILTOTALRow(ByVal row As DETAILTOTALRow)
            Me.Rows.Remove(row)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence
            Dim ds As ScanData = New ScanData
            Dim any1 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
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
            attribute2.FixedValue = "DETAILTOTALDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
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
    End Class
    
End Class
