Option Strict Off
Option Explicit On

Partial Public Class ScanData
    Inherits Global.System.Data.DataSet
    
    Partial Public Class DETAILTOTALDataTable
        Inherits Global.System.Data.DataTable
        Implements Global.System.Collections.IEnumerable
        
        Public Sub LoadFromDetail(ByVal site As String)
			CType(Me.DataSet, ScanData).DETAILTOTAL.Rows.Clear()
			Dim row As DETAILTOTALRow = Nothing
            Dim fact As Double
            Dim detRows() As System.Data.DataRow
            Dim detrow As DETAILRow
			If String.IsNullOrEmpty(site) Then
                detRows = CType(Me.DataSet, ScanData).DETAIL.Select(String.Empty)
                For Each detrow In detRows
                    Try
                        row = Me.FindByNAMEBIN(detrow.NAME, String.Empty)
                    Catch ex As Exception

                    End Try
                    If row Is Nothing Then
                        row = NewDETAILTOTALRow()
                        row.NAME = detrow.NAME
                        If Not detrow.IsBARNull = True Then
                            row.BAR = detrow.BAR
                        End If
                        If Not detrow.IsDSCNull = True Then
                            row.DSC = detrow.DSC
                        End If
                        If Not detrow.IsLOCNull = True Then
                            row.LOC = detrow.LOC
                        End If
                        If Not detrow.IsCNTNull = True Then
                            row.CNT = detrow.CNT
                        End If
                        If Not detrow.IsQTYNull = True Then
                            row.QTY = detrow.QTY
                        End If
                        row.SER = detrow.SER
                        row.LOT = detrow.LOT
                        row.UNT = detrow.UNT
                        row.SHRT = detrow.SHRT
                        row.UCNV = detrow.UCNV
                        row.BIN = String.Empty
                        Me.AddDETAILTOTALRow(row)
                    Else
                        If row.UCNV <= detrow.UCNV Then
                            fact = detrow.UCNV / row.UCNV
                            row.CNT += detrow.CNT * fact
                            row.QTY += detrow.QTY * fact
                        Else
                            fact = row.UCNV / detrow.UCNV
                            row.CNT = detrow.CNT + row.CNT * fact
                            row.QTY = detrow.QTY + row.QTY * fact
                            row.UNT = detrow.UNT
                            row.UCNV = detrow.UCNV
                        End If
                    End If
                Next
            Else
                Dim detrow1 As DETAILRow
                detRows = CType(Me.DataSet, ScanData).DETAIL.Select("Site = '" & site.Replace("'", "''") & "'")
                For Each detrow1 In detRows
                    row = Me.NewDETAILTOTALRow
                    row.NAME = detrow1.NAME
                    If Not detrow1.IsBARNull = True Then
                        row.BAR = detrow1.BAR
                    End If
                    If Not detrow1.IsDSCNull = True Then
                        row.DSC = detrow1.DSC
                    End If
                    If Not detrow1.IsLOCNull = True Then
                        row.LOC = detrow1.LOC
                    End If
                    If Not detrow1.IsCNTNull = True Then
                        row.CNT = detrow1.CNT
                    End If
                    If Not detrow1.IsQTYNull = True Then
                        row.QTY = detrow1.QTY
                    End If
                    row.SER = detrow1.SER
                    row.LOT = detrow1.LOT
                    row.UNT = detrow1.UNT
                    row.SHRT = detrow1.SHRT
                    row.UCNV = detrow1.UCNV
                    row.BIN = detrow1.BIN
                    Me.AddDETAILTOTALRow(row)
                Next
                Dim detrow2 As DETAILRow
                detRows = CType(Me.DataSet, ScanData).DETAIL.Select("Site = ''")
                For Each detrow2 In detRows
                    Try
                        row = Me.FindByNAMEBIN(detrow2.NAME, detrow2.BIN)
                    Catch ex As Exception

                    End Try
                    If row Is Nothing Then
                        row = NewDETAILTOTALRow()
                        row.NAME = detrow2.NAME
                        If Not detrow2.IsBARNull = True Then
                            row.BAR = detrow2.BAR
                        End If
                        If Not detrow2.IsDSCNull = True Then
                            row.DSC = detrow2.DSC
                        End If
                        If Not detrow2.IsLOCNull = True Then
                            row.LOC = detrow2.LOC
                        End If
                        If Not detrow2.IsCNTNull = True Then
                            row.CNT = detrow2.CNT
                        End If
                        If Not detrow2.IsQTYNull = True Then
                            row.QTY = detrow2.QTY
                        End If
                        row.SER = detrow2.SER
                        row.LOT = detrow2.LOT
                        row.UNT = detrow2.UNT
                        row.SHRT = detrow2.SHRT
                        row.UCNV = detrow2.UCNV
                        row.BIN = detrow2.BIN
                        Me.AddDETAILTOTALRow(row)
                    Else
                        fact = detrow2.UCNV / row.UCNV
                        row.CNT += detrow2.CNT * fact
                        row.QTY += detrow2.QTY * fact
                    End If
                Next
            End If
		End Sub
        
		Public Function FindByScan(ByVal Scan As String) As DETAILTOTALRow
			Scan = Scan.Replace("'", "''")
			Dim found As DETAILTOTALRow()
			found = CType(Me.Select(("BAR = '"  _
							+ (Scan + "'"))),DETAILTOTALRow())
			If (found.Length >= 1) Then
				Return found(0)
			End If
			found = CType(Me.Select(("NAME = '"  _
							+ (Scan + "'"))),DETAILTOTALRow())
			If (found.Length >= 1) Then
				Return found(0)
			End If
			found = CType(Me.Select(("SHRT = '"  _
							+ (Scan + "'"))), DETAILTOTALRow())
			If (found.Length >= 1) Then
				Return found(0)
			End If
			Return Nothing
		End Function
    
        Private Sub DETAILtotalDataTable_ColumnChanged(ByVal sender As Object, _
                ByVal e As System.Data.DataColumnChangeEventArgs) Handles Me.ColumnChanged
            If Not m_loading Then
                If (e.Column Is Me.CNTColumn) Then
                    CType(e.Row, DETAILTOTALRow).OnCntChanged()
                ElseIf e.Column Is Me.QTYColumn Then
                    CType(e.Row, DETAILTOTALRow).OnQtyChanged()
                End If
            End If
        End Sub
    End Class

    '''<summary>
    '''Represents the strongly named DataTable class.
    '''</summary>
    <Global.System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")> _
    Public Class BINSDataTable
        Inherits Global.System.Data.DataTable
        Implements Global.System.Collections.IEnumerable

        Private columnBIN As Global.System.Data.DataColumn

        Private columnSITE As Global.System.Data.DataColumn

        Private columnNAME As Global.System.Data.DataColumn

        Private columnORD As Global.System.Data.DataColumn

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overridable Function GetEnumerator() As Global.System.Collections.IEnumerator Implements Global.System.Collections.IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub New()
            MyBase.New()
            Me.TableName = "BINS"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub New(ByVal table As Global.System.Data.DataTable)
            MyBase.New()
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

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property BINColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnBIN
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property SITEColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnSITE
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property NAMEColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnNAME
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property ORDColumn() As Global.System.Data.DataColumn
            Get
                Return Me.columnORD
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Default ReadOnly Property Item(ByVal index As Integer) As BINSRow
            Get
                Return CType(Me.Rows(index), BINSRow)
            End Get
        End Property

        Public Event BINSRowChanging As BINSRowChangeEventHandler

        Public Event BINSRowChanged As BINSRowChangeEventHandler

        Public Event BINSRowDeleting As BINSRowChangeEventHandler

        Public Event BINSRowDeleted As BINSRowChangeEventHandler

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overloads Sub AddBINSRow(ByVal row As BINSRow)
            Me.Rows.Add(row)
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overloads Function AddBINSRow(ByVal BIN As String, ByVal SITE As String, ByVal NAME As String, ByVal ORD As Integer) As BINSRow
            Dim rowBINSRow As BINSRow = CType(Me.NewRow, BINSRow)
            Dim columnValuesArray() As Object = New Object() {BIN, SITE, NAME, ORD}
            rowBINSRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowBINSRow)
            Return rowBINSRow
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Function FindByBIN(ByVal BIN As String) As BINSRow
            Return CType(Me.Rows.Find(New Object() {BIN}), BINSRow)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Overrides Function Clone() As Global.System.Data.DataTable
            Dim cln As BINSDataTable = CType(MyBase.Clone, BINSDataTable)
            cln.InitVars()
            Return cln
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
            Return New BINSDataTable()
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub InitVars()
            Me.columnBIN = MyBase.Columns("BIN")
            Me.columnSITE = MyBase.Columns("SITE")
            Me.columnNAME = MyBase.Columns("NAME")
            Me.columnORD = MyBase.Columns("ORD")
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Private Sub InitClass()
            Me.columnBIN = New Global.System.Data.DataColumn("BIN", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnBIN)
            Me.columnSITE = New Global.System.Data.DataColumn("SITE", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnSITE)
            Me.columnNAME = New Global.System.Data.DataColumn("NAME", GetType(String), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnNAME)
            Me.columnORD = New Global.System.Data.DataColumn("ORD", GetType(Integer), Nothing, Global.System.Data.MappingType.Element)
            MyBase.Columns.Add(Me.columnORD)
            Me.Constraints.Add(New Global.System.Data.UniqueConstraint("Constraint1", New Global.System.Data.DataColumn() {Me.columnBIN}, True))
            Me.columnBIN.AllowDBNull = False
            Me.columnBIN.Unique = True
            Me.CaseSensitive = True
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Function NewBINSRow() As BINSRow
            Return CType(Me.NewRow, BINSRow)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
            Return New BINSRow(builder)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Function GetRowType() As Global.System.Type
            Return GetType(BINSRow)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowChanged(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            RaiseEvent BINSRowChanged(Me, New BINSRowChangeEvent(CType(e.Row, BINSRow), e.Action))
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowChanging(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            RaiseEvent BINSRowChanging(Me, New BINSRowChangeEvent(CType(e.Row, BINSRow), e.Action))
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowDeleted(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            RaiseEvent BINSRowDeleted(Me, New BINSRowChangeEvent(CType(e.Row, BINSRow), e.Action))
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Protected Overrides Sub OnRowDeleting(ByVal e As Global.System.Data.DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            RaiseEvent BINSRowDeleting(Me, New BINSRowChangeEvent(CType(e.Row, BINSRow), e.Action))
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub RemoveBINSRow(ByVal row As BINSRow)
            Me.Rows.Remove(row)
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Shared Function GetTypedTableSchema(ByVal xs As Global.System.Xml.Schema.XmlSchemaSet) As Global.System.Xml.Schema.XmlSchemaComplexType
            Dim type As Global.System.Xml.Schema.XmlSchemaComplexType = New Global.System.Xml.Schema.XmlSchemaComplexType()
            Dim sequence As Global.System.Xml.Schema.XmlSchemaSequence = New Global.System.Xml.Schema.XmlSchemaSequence()
            Dim ds As ScanData = New ScanData()
            Dim any1 As Global.System.Xml.Schema.XmlSchemaAny = New Global.System.Xml.Schema.XmlSchemaAny()
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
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
            attribute2.FixedValue = "BINSDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Dim dsSchema As Global.System.Xml.Schema.XmlSchema = ds.GetSchemaSerializable
            If xs.Contains(dsSchema.TargetNamespace) Then
                Dim s1 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Dim s2 As Global.System.IO.MemoryStream = New Global.System.IO.MemoryStream()
                Try
                    Dim schema As Global.System.Xml.Schema.XmlSchema = Nothing
                    dsSchema.Write(s1)
                    Dim schemas As Global.System.Collections.IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                    Do While schemas.MoveNext
                        schema = CType(schemas.Current, Global.System.Xml.Schema.XmlSchema)
                        s2.SetLength(0)
                        schema.Write(s2)
                        If (s1.Length = s2.Length) Then
                            s1.Position = 0
                            s2.Position = 0

                            Do While ((s1.Position <> s1.Length) _
                                        AndAlso (s1.ReadByte = s2.ReadByte))


                            Loop
                            If (s1.Position = s1.Length) Then
                                Return type
                            End If
                        End If

                    Loop
                Finally
                    If (Not (s1) Is Nothing) Then
                        s1.Close()
                    End If
                    If (Not (s2) Is Nothing) Then
                        s2.Close()
                    End If
                End Try
            End If
            xs.Add(dsSchema)
            Return type
        End Function

        Public Sub BeginFill()
            Me.BeginInit()
            Me.BeginLoadData()
            Me.Rows.Clear()
        End Sub

        Public Sub AddRow(ByVal flds() As String)
            If Not String.IsNullOrEmpty(flds(0)) Then
                If String.IsNullOrEmpty(flds(1)) Then
                    Return
                End If
                If Me.FindByBIN(flds(0)) IsNot Nothing Then
                    Return
                End If
                Dim binName As String
                If String.IsNullOrEmpty(flds(2)) Then
                    binName = "[Unnamed]"
                Else
                    binName = flds(2)
                End If
                Me.AddBINSRow(flds(0), flds(1), binName, Me.Rows.Count + 1)
            End If
        End Sub

        Public Sub EndFill()
            Me.EndLoadData()
            Me.EndInit()
            Me.AcceptChanges()
        End Sub

        Public Function FindUnassigned(ByVal site As String) As BINSRow
            If site IsNot Nothing Then
                site = site.Replace("'", "''")
            End If
            Dim found As BINSRow() = CType(Me.Select("Site = '" & site & "' AND Name = 'Unassigned'"), BINSRow())
            If found.Length > 0 Then
                Return found(0)
            End If
            Return Nothing
        End Function
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class TRANSRow
        Inherits Global.System.Data.DataRow

        Private tableTRANS As TRANSDataTable

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableTRANS = CType(Me.Table, TRANSDataTable)
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property TXNID() As String
            Get
                Return CType(Me(Me.tableTRANS.TXNIDColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableTRANS.TXNIDColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property REFN() As String
            Get
                Try
                    Return CType(Me(Me.tableTRANS.REFNColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'REFN' in table 'TRANS' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableTRANS.REFNColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property WHO() As String
            Get
                Try
                    Return CType(Me(Me.tableTRANS.WHOColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'WHO' in table 'TRANS' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableTRANS.WHOColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property TDATE() As String
            Get
                Try
                    Return CType(Me(Me.tableTRANS.TDATEColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'TDATE' in table 'TRANS' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableTRANS.TDATEColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property [STATUS]() As String
            Get
                Try
                    Return CType(Me(Me.tableTRANS.STATUSColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'STATUS' in table 'TRANS' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableTRANS.STATUSColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property MODE() As Short
            Get
                Try
                    Return CType(Me(Me.tableTRANS.MODEColumn), Short)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'MODE' in table 'TRANS' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Short)
                Me(Me.tableTRANS.MODEColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property QTYPAT() As String
            Get
                Try
                    Return CType(Me(Me.tableTRANS.QTYPATColumn), String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'QTYPAT' in table 'TRANS' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As String)
                Me(Me.tableTRANS.QTYPATColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property FILENAME() As String
            Get
                Return CType(Me(Me.tableTRANS.FILENAMEColumn), String)
            End Get
            Set(ByVal value As String)
                Me(Me.tableTRANS.FILENAMEColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property MARK() As Boolean
            Get
                Try
                    Return CType(Me(Me.tableTRANS.MARKColumn), Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'MARK' in table 'TRANS' is DBNull.", e)
                End Try
            End Get
            Set(ByVal value As Boolean)
                Me(Me.tableTRANS.MARKColumn) = value
            End Set
        End Property

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Function IsREFNNull() As Boolean
            Return Me.IsNull(Me.tableTRANS.REFNColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub SetREFNNull()
            Me(Me.tableTRANS.REFNColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Function IsWHONull() As Boolean
            Return Me.IsNull(Me.tableTRANS.WHOColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub SetWHONull()
            Me(Me.tableTRANS.WHOColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Function IsTDATENull() As Boolean
            Return Me.IsNull(Me.tableTRANS.TDATEColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub SetTDATENull()
            Me(Me.tableTRANS.TDATEColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Function IsSTATUSNull() As Boolean
            Return Me.IsNull(Me.tableTRANS.STATUSColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub SetSTATUSNull()
            Me(Me.tableTRANS.STATUSColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Function IsMODENull() As Boolean
            Return Me.IsNull(Me.tableTRANS.MODEColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub SetMODENull()
            Me(Me.tableTRANS.MODEColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Function IsQTYPATNull() As Boolean
            Return Me.IsNull(Me.tableTRANS.QTYPATColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub SetQTYPATNull()
            Me(Me.tableTRANS.QTYPATColumn) = Global.System.Convert.DBNull
        End Sub

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Function IsMARKNull() As Boolean
            Return Me.IsNull(Me.tableTRANS.MARKColumn)
        End Function

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Sub SetMARKNull()
            Me(Me.tableTRANS.MARKColumn) = Global.System.Convert.DBNull
        End Sub

	End Class

End Class
