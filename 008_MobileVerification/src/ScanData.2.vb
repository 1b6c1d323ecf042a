' Typed DataSet tables for scan counting. DETAILDataTable keeps one row per item NAME, SITE and
' BIN, with an expected QTY and a counted CNT. AddScan and RemoveScan change CNT in one of two
' ways. With no site, the amount is spread over all rows of the item. With a site, it goes to one
' row, and quantity is borrowed from a site total row, then from a general total row, and returned
' on removal. UpdateStatus sums up the table as a status. TRANSDataTable.Fill rebuilds its rows
' from the first line of each matching file by marking and sweeping.
Imports System.IO
Imports System.Xml.Schema

Partial Public Class ScanData
    Inherits DataSet
#Region "Danh dinh"

    ''' <summary>
    ''' The XmlSchemaProvider attribute makes XML serialization call GetTypedTableSchema for this
    ''' table's schema.
    ''' </summary>
    <System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")> _
    Public Class DETAILDataTable
        Inherits DataTable
        Implements IEnumerable

#Region "Members"
        ''' <summary>
        ''' The column fields are set by InitClass for a new table, or by InitVars after cloning.
        ''' The constructor that takes a table sets neither, so they stay Nothing until InitVars
        ''' runs.
        ''' </summary>
        Private columnNAME As DataColumn
        Private columnBAR As DataColumn
        Private columnDSC As DataColumn
        Private columnLOC As DataColumn
        Private columnQTY As DataColumn
        Private columnCNT As DataColumn
        Private columnSER As DataColumn
        Private columnLOT As DataColumn
        Private columnUNT As DataColumn
        Private columnSITE As DataColumn
        Private columnSHRT As DataColumn
        Private columnUCNV As DataColumn
        Private columnSQTY As DataColumn
        Private columnBIN As DataColumn

        Public Sub New()
            MyBase.New()
            Me.TableName = "DETAIL"
            ' BeginInit and EndInit bracket the column and constraint setup, so it is applied as
            ' one initialization.
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

        ''' <summary>
        ''' Copies table-level settings from an existing table. CaseSensitive, Locale (compared by
        ''' culture name) and Namespace are copied only where they differ from the owning DataSet's,
        ''' so values the table would inherit anyway stay inherited. It reads table.DataSet, so the
        ''' source table must belong to a DataSet. No columns are created here.
        ''' </summary>
        Friend Sub New(ByVal table As DataTable)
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

        Public ReadOnly Property NAMEColumn() As DataColumn
            Get
                Return Me.columnNAME
            End Get
        End Property

        Public ReadOnly Property BARColumn() As DataColumn
            Get
                Return Me.columnBAR
            End Get
        End Property

        Public ReadOnly Property DSCColumn() As DataColumn
            Get
                Return Me.columnDSC
            End Get
        End Property

        Public ReadOnly Property LOCColumn() As DataColumn
            Get
                Return Me.columnLOC
            End Get
        End Property

        Public ReadOnly Property QTYColumn() As DataColumn
            Get
                Return Me.columnQTY
            End Get
        End Property

        Public ReadOnly Property CNTColumn() As DataColumn
            Get
                Return Me.columnCNT
            End Get
        End Property

        Public ReadOnly Property SERColumn() As DataColumn
            Get
                Return Me.columnSER
            End Get
        End Property

        Public ReadOnly Property LOTColumn() As DataColumn
            Get
                Return Me.columnLOT
            End Get
        End Property

        Public ReadOnly Property UNTColumn() As DataColumn
            Get
                Return Me.columnUNT
            End Get
        End Property

        Public ReadOnly Property SITEColumn() As DataColumn
            Get
                Return Me.columnSITE
            End Get
        End Property

        Public ReadOnly Property SHRTColumn() As DataColumn
            Get
                Return Me.columnSHRT
            End Get
        End Property

        Public ReadOnly Property UCNVColumn() As DataColumn
            Get
                Return Me.columnUCNV
            End Get
        End Property

        Public ReadOnly Property SQTYColumn() As DataColumn
            Get
                Return Me.columnSQTY
            End Get
        End Property

        Public ReadOnly Property BINColumn() As DataColumn
            Get
                Return Me.columnBIN
            End Get
        End Property

        ''' <summary>
        ''' The same as Rows.Count, so rows marked Deleted but not yet accepted are still counted.
        ''' </summary>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property
#End Region

#Region "Indexer"
        ''' <summary>
        ''' Enumerates the untyped Rows collection, so callers get DataRow objects and must cast
        ''' them to DETAILRow.
        ''' </summary>
        Public Overridable Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function

        ''' <summary>
        ''' The cast holds because NewRowFromBuilder makes every row a DETAILRow. An index outside
        ''' Rows throws from the collection.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As DETAILRow
            Get
                Return CType(Me.Rows(index), DETAILRow)
            End Get
        End Property
#End Region

#Region "Danh dinh"
        ''' <summary>
        ''' These typed events are raised by the On* overrides below, and only when a handler is
        ''' attached.
        ''' </summary>
        Public Event DETAILRowChanging As DETAILRowChangeEventHandler
        Public Event DETAILRowChanged As DETAILRowChangeEventHandler
        Public Event DETAILRowDeleting As DETAILRowChangeEventHandler
        Public Event DETAILRowDeleted As DETAILRowChangeEventHandler
#End Region

#Region "Functions"
        Public Overloads Sub AddDETAILRow(ByVal row As DETAILRow)
            Me.Rows.Add(row)
        End Sub

        ''' <summary>
        ''' The array order must match the order in which InitClass adds the columns, because
        ''' ItemArray assigns by position. A NAME, SITE, BIN combination that is already present
        ''' violates the primary key, so Rows.Add throws.
        ''' </summary>
        Public Overloads Function AddDETAILRow(ByVal NAME As String, ByVal BAR As String, ByVal DSC As String, ByVal LOC As String, ByVal QTY As Decimal, ByVal CNT As Decimal, ByVal SER As Boolean, ByVal LOT As Boolean, ByVal UNT As String, ByVal SITE As String, ByVal SHRT As String, ByVal UCNV As Decimal, ByVal SQTY As Decimal, ByVal BIN As String) As DETAILRow
            Dim rowDETAILRow As DETAILRow = CType(Me.NewRow, DETAILRow)
            Dim columnValuesArray() As Object = New Object() {NAME, BAR, DSC, LOC, QTY, CNT, SER, LOT, UNT, SITE, SHRT, UCNV, SQTY, BIN}
            rowDETAILRow.ItemArray = columnValuesArray
            Me.Rows.Add(rowDETAILRow)
            Return rowDETAILRow
        End Function

        ''' <summary>
        ''' Rows.Find uses the primary key set in InitClass, in the order NAME, SITE, BIN, and
        ''' returns Nothing when nothing matches. Matching is case-sensitive because InitClass sets
        ''' CaseSensitive.
        ''' </summary>
        Public Function FindByNAMESITEBIN(ByVal NAME As String, ByVal SITE As String, ByVal BIN As String) As DETAILRow
            Return CType(Me.Rows.Find(New Object() {NAME, SITE, BIN}), DETAILRow)
        End Function

        ''' <summary>
        ''' Finds the site-level row for an item. It tries the row with an empty BIN for that site
        ''' first, then the row in the site's unassigned bin from BINS. For example, with no row at
        ''' (name, "A", "") and "U" as site A's unassigned bin, the result is the row (name, "A",
        ''' "U"), or Nothing if neither exists. The table must belong to a ScanData for the cast and
        ''' the BINS lookup.
        ''' </summary>
        Private Function FindSiteTotal(ByVal name As String, ByVal site As String) As DETAILRow
            Dim unassigned As BINSRow = CType(Me.DataSet, ScanData).BINS.FindUnassigned(site)
            FindSiteTotal = FindByNAMESITEBIN(name, site, String.Empty)
            If FindSiteTotal Is Nothing AndAlso unassigned IsNot Nothing Then FindSiteTotal = FindByNAMESITEBIN(name, site, unassigned.BIN)
        End Function

        ''' <summary>
        ''' The base Clone creates the copy through CreateInstance, so the DirectCast holds.
        ''' InitVars then points the column fields at the clone's own Columns entries by name.
        ''' </summary>
        Public Overloads Overrides Function Clone() As DataTable
            Dim cln As DETAILDataTable = DirectCast(MyBase.Clone, DETAILDataTable)
            cln.InitVars()
            Return cln
        End Function

        ''' <summary>
        ''' Used by the base Clone and Copy so that copies are DETAILDataTable rather than plain
        ''' DataTable.
        ''' </summary>
        Protected Overrides Function CreateInstance() As DataTable
            Return New DETAILDataTable
        End Function
#End Region

#Region "Schema Functions"

        ''' <summary>
        ''' Looks up each column by name. A name not found leaves its field Nothing, because the
        ''' DataColumnCollection string indexer returns Nothing for an unknown name.
        ''' </summary>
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
            Me.columnSITE = MyBase.Columns("SITE")
            Me.columnSHRT = MyBase.Columns("SHRT")
            Me.columnUCNV = MyBase.Columns("UCNV")
            Me.columnSQTY = MyBase.Columns("SQTY")
            Me.columnBIN = MyBase.Columns("BIN")
        End Sub

        ''' <summary>
        ''' The order of Columns.Add here sets the positions that AddDETAILRow's ItemArray relies
        ''' on.
        ''' </summary>
        Private Sub InitClass()
            Me.columnNAME = New DataColumn("NAME", GetType(String), Nothing, MappingType.Element)
            MyBase.Columns.Add(Me.columnNAME)
            Me.columnBAR = New DataColumn("BAR", GetType(String), Nothing, MappingType.Element)
            MyBase.Columns.Add(Me.columnBAR)
            Me.columnDSC = New DataColumn("DSC", GetType(String), Nothing, MappingType.Element)
            MyBase.Columns.Add(Me.columnDSC)
            Me.columnLOC = New DataColumn("LOC", GetType(String), Nothing, MappingType.Element)
            MyBase.Columns.Add(Me.columnLOC)
            Me.columnQTY = New DataColumn("QTY", GetType(Decimal), Nothing, MappingType.Element)
            MyBase.Columns.Add(Me.columnQTY)
            Me.columnCNT = New DataColumn("CNT", GetType(Decimal), Nothing, MappingType.Element)
            MyBase.Columns.Add(Me.columnCNT)
            Me.columnSER = New DataColumn("SER", GetType(Boolean), Nothing, MappingType.Element)
            MyBase.Columns.Add(Me.columnSER)
            Me.columnLOT = New DataColumn("LOT", GetType(Boolean), Nothing, MappingType.Element)
            MyBase.Columns.Add(Me.columnLOT)
            Me.columnUNT = New DataColumn("UNT", GetType(String), Nothing, MappingType.Element)
            MyBase.Columns.Add(Me.columnUNT)
            Me.columnSITE = New DataColumn("SITE", GetType(String), Nothing, MappingType.Element)
            MyBase.Columns.Add(Me.columnSITE)
            Me.columnSHRT = New DataColumn("SHRT", GetType(String), Nothing, MappingType.Element)
            MyBase.Columns.Add(Me.columnSHRT)
            Me.columnUCNV = New DataColumn("UCNV", GetType(Decimal), Nothing, MappingType.Element)
            MyBase.Columns.Add(Me.columnUCNV)
            Me.columnSQTY = New DataColumn("SQTY", GetType(Decimal), Nothing, MappingType.Element)
            MyBase.Columns.Add(Me.columnSQTY)
            Me.columnBIN = New DataColumn("BIN", GetType(String), Nothing, MappingType.Element)
            MyBase.Columns.Add(Me.columnBIN)
            ' The True argument makes this unique constraint the primary key, which
            ' FindByNAMESITEBIN and Rows.Find depend on. Adding a second row with the same NAME,
            ' SITE and BIN throws.
            Me.Constraints.Add(New UniqueConstraint("Constraint1", New DataColumn() {Me.columnNAME, Me.columnSITE, Me.columnBIN}, True))
            Me.columnNAME.AllowDBNull = False
            Me.columnNAME.MaxLength = 160
            Me.columnBAR.MaxLength = 160
            Me.columnDSC.MaxLength = 160
            Me.columnLOC.MaxLength = 160
            Me.columnUNT.MaxLength = 31
            Me.columnSITE.AllowDBNull = False
            Me.columnSITE.MaxLength = 50
            Me.columnSHRT.MaxLength = 160
            Me.columnBIN.AllowDBNull = False
            ' With CaseSensitive set, "abc" and "ABC" are different keys, and Select filters
            ' compare strings exactly.
            Me.CaseSensitive = True
        End Sub

        ''' <summary>
        ''' Returns a detached row. It becomes part of the table only after AddDETAILRow.
        ''' </summary>
        Public Overloads Function NewDETAILRow() As DETAILRow
            Return DirectCast(Me.NewRow, DETAILRow)
        End Function

        ''' <summary>
        ''' Makes the table build DETAILRow instances, which keeps every CType to DETAILRow in this
        ''' class valid.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New DETAILRow(builder)
        End Function

        Protected Overrides Function GetRowType() As System.Type
            Return GetType(DETAILRow)
        End Function

        ''' <summary>
        ''' Each override calls the base first, so the untyped DataTable events still fire.
        ''' DETAILRowChangedEvent is the event's delegate field and is Nothing when no handler is
        ''' attached.
        ''' </summary>
        Protected Overrides Sub OnRowChanged(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanged(e)
            If (Not (Me.DETAILRowChangedEvent) Is Nothing) Then
                RaiseEvent DETAILRowChanged(Me, New DETAILRowChangeEvent(CType(e.Row, DETAILRow), e.Action))
            End If
        End Sub

        Protected Overrides Sub OnRowChanging(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowChanging(e)
            If (Not (Me.DETAILRowChangingEvent) Is Nothing) Then
                RaiseEvent DETAILRowChanging(Me, New DETAILRowChangeEvent(CType(e.Row, DETAILRow), e.Action))
            End If
        End Sub

        Protected Overrides Sub OnRowDeleted(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleted(e)
            If (Not (Me.DETAILRowDeletedEvent) Is Nothing) Then
                RaiseEvent DETAILRowDeleted(Me, New DETAILRowChangeEvent(CType(e.Row, DETAILRow), e.Action))
            End If
        End Sub

        Protected Overrides Sub OnRowDeleting(ByVal e As DataRowChangeEventArgs)
            MyBase.OnRowDeleting(e)
            If (Not (Me.DETAILRowDeletingEvent) Is Nothing) Then
                RaiseEvent DETAILRowDeleting(Me, New DETAILRowChangeEvent(CType(e.Row, DETAILRow), e.Action))
            End If
        End Sub

        ''' <summary>
        ''' Rows.Remove takes the row out at once instead of marking it Deleted, so AcceptChanges or
        ''' RejectChanges have nothing to act on for it afterwards.
        ''' </summary>
        Public Sub RemoveDETAILRow(ByVal row As DETAILRow)
            Me.Rows.Remove(row)
        End Sub

        ''' <summary>
        ''' Builds the complex type for this table. Its sequence is any XSD content (zero or more)
        ''' followed by at least one diffgram element, and it has fixed namespace and tableTypeName
        ''' attributes. The DataSet's schema is added to xs unless an identical schema is already
        ''' there.
        ''' </summary>
        Public Shared Function GetTypedTableSchema(ByVal xs As XmlSchemaSet) As XmlSchemaComplexType
            Dim type As XmlSchemaComplexType = New XmlSchemaComplexType
            Dim sequence As XmlSchemaSequence = New XmlSchemaSequence
            Dim ds As ScanData = New ScanData
            Dim any1 As XmlSchemaAny = New XmlSchemaAny
            any1.Namespace = "http://www.w3.org/2001/XMLSchema"
            any1.MinOccurs = New Decimal(0)
            any1.MaxOccurs = Decimal.MaxValue
            any1.ProcessContents = XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any1)
            Dim any2 As XmlSchemaAny = New XmlSchemaAny
            any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1"
            any2.MinOccurs = New Decimal(1)
            any2.ProcessContents = XmlSchemaContentProcessing.Lax
            sequence.Items.Add(any2)
            Dim attribute1 As XmlSchemaAttribute = New XmlSchemaAttribute
            attribute1.Name = "namespace"
            attribute1.FixedValue = ds.Namespace
            type.Attributes.Add(attribute1)
            Dim attribute2 As XmlSchemaAttribute = New XmlSchemaAttribute
            attribute2.Name = "tableTypeName"
            attribute2.FixedValue = "DETAILDataTable"
            type.Attributes.Add(attribute2)
            type.Particle = sequence
            Dim dsSchema As XmlSchema = ds.GetSchemaSerializable
            ' Schemas with the same target namespace are compared by writing both to memory and
            ' checking lengths, then bytes. A full match returns early, so the same schema is
            ' never added twice.
            If xs.Contains(dsSchema.TargetNamespace) Then
                Dim s1 As MemoryStream = New MemoryStream
                Dim s2 As MemoryStream = New MemoryStream
                Try
                    Dim schema As XmlSchema = Nothing
                    dsSchema.Write(s1)
                    Dim schemas As IEnumerator = xs.Schemas(dsSchema.TargetNamespace).GetEnumerator
                    Do While schemas.MoveNext
                        schema = CType(schemas.Current, XmlSchema)
                        ' s2 is reused for each candidate schema, so truncating it drops the
                        ' previous candidate's bytes before writing the next.
                        s2.SetLength(0)
                        schema.Write(s2)
                        If (s1.Length = s2.Length) Then
                            s1.Position = 0
                            s2.Position = 0

                            ' Stops at the first differing byte or at the end of s1. Reaching the
                            ' end means every byte matched.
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
#End Region

#Region "Subs"
        ''' <summary>
        ''' Appends each row through the row's own Save, in Rows order, into the shared
        ''' StringBuilder.
        ''' </summary>
        Public Sub Save(ByVal sb As System.Text.StringBuilder)
            Dim dr As DETAILRow
            For Each dr In Rows
                dr.Save(sb)
            Next
        End Sub

        ''' <summary>
        ''' The checks run in order, and the first match wins. No row with CNT different from QTY
        ''' gives Completed, which also covers an empty table. Otherwise, every CNT being 0 gives
        ''' "Open", and no row over its QTY gives "Short". Anything else gives "Over". For example,
        ''' one row short plus one row over gives "Over".
        ''' </summary>
        Public Sub UpdateStatus()
            If Me.Select("CNT <> QTY").Length = 0 Then
                CurRow.STATUS = Base.This.Completed
            ElseIf Me.Select("CNT <> 0").Length = 0 Then
                CurRow.STATUS = "Open"
            ElseIf Me.Select("CNT > QTY").Length = 0 Then
                CurRow.STATUS = "Short"
            Else
                CurRow.STATUS = "Over"
            End If
        End Sub

        ''' <summary>
        ''' An empty or null site spreads the scan over the item's rows. Otherwise the scan goes to
        ''' the row at the given site and bin, which is created if needed and topped up with
        ''' quantity borrowed from the totals.
        ''' </summary>
        Public Sub AddScan(ByVal r As DETAILTOTALRow, ByVal aqty As Decimal, ByVal site As String, ByVal bin As String)
            Dim items() As DETAILRow
            Dim i As Integer
            Dim detail, dtotal, stotal As DETAILRow
            Dim ds As ScanData
            If String.IsNullOrEmpty(site) Then  'Add To All Strategy
                ' Doubling single quotes keeps a NAME that contains an apostrophe from breaking
                ' the Select filter.
                items = CType(Me.Select("NAME = '" + r.NAME.Replace("'", "''") + "'"), DETAILRow())
                If items.Length > 0 Then
                    For i = 0 To items.Length - 1
                        ' Each row's AddScan returns how much of the amount it took, and that is
                        ' subtracted from aqty. For example, with aqty 10 and rows taking 4 and 3,
                        ' the 3 left over goes on below.
                        aqty -= items(i).AddScan(aqty, r.UCNV)
                        If aqty = 0 Then Exit For
                    Next
                    ' The leftover is added to CNT of the first row whose UCNV equals the scanned
                    ' unit. It is dropped if no row matches, and nothing is recorded if the item
                    ' has no rows.
                    If aqty > 0 Then
                        For i = 0 To items.Length - 1
                            If r.UCNV = items(i).UCNV Then
                                items(i).CNT += aqty
                                Exit For
                            End If
                        Next
                    End If
                End If
            Else
                detail = Nothing
                dtotal = Nothing
                stotal = Nothing

                ds = CType(Me.DataSet, ScanData)
                detail = FindByNAMESITEBIN(r.NAME, site, bin)
                dtotal = FindSiteTotal(r.NAME, site)
                ' The general total is the row with an empty site and bin. If there is none, the
                ' row in the unspecified site's unassigned bin is used instead.
                stotal = FindByNAMESITEBIN(r.NAME, String.Empty, String.Empty)
                If stotal Is Nothing Then
                    Dim s As SitesRow = ds.Sites.FindUnspecifiedSite()
                    If s IsNot Nothing Then
                        Dim b As BINSRow = ds.BINS.FindUnassigned(s.SITE)
                        If b IsNot Nothing Then
                            stotal = FindByNAMESITEBIN(r.NAME, s.SITE, b.BIN)
                        End If
                    End If
                End If

                ' A new row starts with QTY, CNT and SQTY at 0, so all of its QTY comes from
                ' borrowing below. Null BAR, DSC and LOC become empty strings.
                If detail Is Nothing Then
                    detail = NewDETAILRow()
                    detail.NAME = r.NAME
                    If r.IsBARNull Then
                        detail.BAR = String.Empty
                    Else
                        detail.BAR = r.BAR
                    End If
                    If r.IsDSCNull Then
                        detail.DSC = String.Empty
                    Else
                        detail.DSC = r.DSC
                    End If
                    If r.IsLOCNull Then
                        detail.LOC = String.Empty
                    Else
                        detail.LOC = r.LOC
                    End If
                    detail.CNT = 0
                    detail.QTY = 0
                    detail.SER = r.SER
                    detail.LOT = r.LOT
                    detail.UNT = r.UNT
                    detail.SHRT = r.SHRT
                    detail.UCNV = r.UCNV
                    detail.SITE = site
                    detail.SQTY = 0
                    detail.BIN = bin
                    AddDETAILRow(detail)
                End If

                ' Borrowing happens only when the scan exceeds the row's open amount, QTY minus
                ' CNT. The site total is asked first. The second check recomputes the gap after
                ' AddQty, so the general total is asked only for what is still missing. For
                ' example, with QTY 0, CNT 0 and aqty 5, if the site total supplies 3 and QTY
                ' becomes 3, the general total is asked for 2.
                If (dtotal IsNot Nothing) AndAlso (aqty > (detail.QTY - detail.CNT)) Then
                    detail.AddQty(dtotal.BorrowQty(aqty - (detail.QTY - detail.CNT), detail.UCNV))
                End If

                If (stotal IsNot Nothing) AndAlso (aqty > (detail.QTY - detail.CNT)) Then
                    detail.AddQty(stotal.BorrowQty(aqty - (detail.QTY - detail.CNT), detail.UCNV))
                End If

                ' CNT always grows by the full amount. Any part the totals could not cover shows
                ' as CNT above QTY.
                detail.CNT += aqty
            End If
        End Sub

        Public Sub RemoveScan(ByVal r As DETAILTOTALRow, ByVal aqty As Decimal, ByVal site As String, ByVal bin As String)
            Dim items() As DETAILRow
            Dim i As Integer
            Dim detail, stotal As DETAILRow
            ' The mirror of AddScan. Each row's RemoveScan returns how much it removed, and any
            ' remainder comes off CNT of the first row whose UCNV matches the scanned unit.
            If String.IsNullOrEmpty(site) Then  'Remove From All Strategy
                items = CType(Me.Select("NAME = '" + r.NAME.Replace("'", "''") + "'"), DETAILRow())
                If items.Length > 0 Then
                    For i = 0 To items.Length - 1
                        aqty -= items(i).RemoveScan(aqty, r.UCNV)
                        If aqty = 0 Then Exit For
                    Next
                    If aqty > 0 Then
                        For i = 0 To items.Length - 1
                            If r.UCNV = items(i).UCNV Then
                                items(i).CNT -= aqty
                                Exit For
                            End If
                        Next
                    End If
                End If
            Else
                detail = Nothing
                stotal = Nothing

                detail = FindByNAMESITEBIN(r.NAME, site, bin)
                stotal = FindByNAMESITEBIN(r.NAME, String.Empty, String.Empty)
                ' As in AddScan, the site total, or the row in the site's unassigned bin, comes
                ' before the general total.
                Dim dtotal As DETAILRow = FindSiteTotal(r.NAME, site)
                ' The identity check keeps a scan that was made in the site total's own row from
                ' returning quantity to itself.
                If dtotal IsNot Nothing AndAlso dtotal IsNot detail Then stotal = dtotal
                If detail IsNot Nothing Then
                    ' CNT is lowered even when no total exists. If no row exists at that site and
                    ' bin, nothing changes.
                    detail.CNT -= aqty
                    ' QTY above SQTY is the borrowed part. Only that part goes back to the total it
                    ' was borrowed from, and only up to the removed amount.
                    If (stotal IsNot Nothing) AndAlso (detail.QTY <> detail.SQTY) Then
                        ' For example, with QTY 8 and SQTY 5, the borrowed part is 3. Removing 2
                        ' returns 2 and sets QTY to 6. Removing 4 returns all 3 and puts QTY back
                        ' to SQTY.
                        If (detail.QTY - detail.SQTY) > aqty Then
                            stotal.ReturnQty(aqty, detail.UCNV)
                            detail.QTY -= aqty
                        Else
                            stotal.ReturnQty(detail.QTY - detail.SQTY, detail.UCNV)
                            ' A row with SQTY 0 held only borrowed quantity, so once that is
                            ' returned the row is deleted rather than left at zero.
                            If detail.SQTY = 0 Then
                                detail.Delete()
                            Else
                                detail.QTY = detail.SQTY
                            End If
                        End If
                    End If
                End If
            End If
        End Sub
#End Region

    End Class

    <System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")> _
    Partial Public Class LINESDataTable
        Inherits DataTable
        Implements IEnumerable

        ''' <summary>
        ''' Column fields of the LINES table, set up through InitClass from the constructor.
        ''' </summary>
        Private columnNAME As DataColumn
        Private columnVALUE As DataColumn
        Private columnCNT As DataColumn
        Private columnSITE As DataColumn
        Private columnBIN As DataColumn

        Public Event LINESRowChanging As LINESRowChangeEventHandler
        Public Event LINESRowChanged As LINESRowChangeEventHandler
        Public Event LINESRowDeleting As LINESRowChangeEventHandler
        Public Event LINESRowDeleted As LINESRowChangeEventHandler
        ''' <summary>
        ''' LICntChanged is Shared, so a handler is attached to the class rather than to one table,
        ''' and it hears the event from every LINES table.
        ''' </summary>
        Public Shared Event LICntChanged As LICntChangedEventHandler

        ''' <summary>
        ''' Returns the untyped Rows enumerator, so callers get DataRow objects.
        ''' </summary>
        Public Overridable Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.Rows.GetEnumerator
        End Function

        Public Sub New()
            MyBase.New()
            Me.TableName = "LINES"
            Me.BeginInit()
            Me.InitClass()
            Me.EndInit()
        End Sub

    End Class

    Partial Public Class TRANSDataTable
        Inherits DataTable

#Region "Events"
        ''' <summary>
        ''' Reloads the table from the data directory. Between ClearMark and DeleteUnmarked,
        ''' LoadFile sets MARK on rows whose file it reads again, and DeleteUnmarked runs only after
        ''' every file has been read. BeginLoadData suspends notifications, index upkeep and
        ''' constraints until EndLoadData. AcceptChanges at the end leaves the reload with no
        ''' pending changes.
        ''' </summary>
        Public Sub Fill()
            BeginLoadData()
            ClearMark()

            Dim f As String
            For Each f In Directory.GetFiles(DataDir, Base.This.Pattern)
                ' The ToUpper comparison skips SITES.TXT whatever its case.
                If Path.GetFileName(f).ToUpper <> "SITES.TXT" Then
                    LoadFile(f)
                End If
            Next
            DeleteUnmarked()
            EndLoadData()
            AcceptChanges()
        End Sub

        ''' <summary>
        ''' Reads only the first line of the file and splits it on tabs. Any failure to open or read
        ''' is swallowed and leaves fields Nothing, and an empty file makes ReadLine return Nothing,
        ''' so Split throws and is caught. Either way the file is skipped.
        ''' </summary>
        Private Sub LoadFile(ByVal file As String)
            Dim sr As StreamReader = Nothing
            Dim fields() As String = Nothing
            Dim headr As TRANSRow
            headr = FindByFILENAME(file)
            Try
                sr = New StreamReader(file)
                fields = sr.ReadLine.Split(New Char() {ChrW(9)})
            Catch ex As Exception
            Finally
                ' sr is Nothing if the StreamReader constructor failed, so Close throws, and the
                ' inner Try swallows that.
                Try
                    sr.Close()
                Catch ex2 As Exception
                End Try
            End Try
            ' At least 8 fields are required, and field 0 is not used. A file whose field 6 is not
            ' a Short is skipped too.
            If (Not fields Is Nothing) AndAlso (fields.Length >= 8) AndAlso Short.TryParse(fields(6), Nothing) Then
                ' Rows are matched by the full file path. For a row that already exists, only
                ' STATUS (field 5) is refreshed and the row is marked, while the other fields keep
                ' their first-loaded values.
                If headr Is Nothing Then
                    ' CType to Short cannot fail here, because TryParse has already accepted field
                    ' 6.
                    AddTRANSRow(fields(1), fields(2), fields(3), fields(4), fields(5), CType(fields(6), Short), fields(7), file, True)
                Else
                    headr.STATUS = fields(5)
                    headr.MARK = True
                End If
            End If
        End Sub
 
#End Region

        ''' <summary>
        ''' Select returns an empty array when nothing matches, so indexing it at 0 throws, and the
        ''' Catch turns that into Nothing. A Nothing value throws in Replace and returns Nothing
        ''' too. If several rows match, the first is returned.
        ''' </summary>
        Public Function FindByFILENAME(ByVal value As String) As TRANSRow
            Try
                Return CType(Me.Select("FILENAME = '" + value.Replace("'", "''") + "'")(0), TRANSRow)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The same lookup pattern as FindByFILENAME, on REFN, with the same Nothing results for no
        ''' match or a Nothing value.
        ''' </summary>
        Public Function FindByREFN(ByVal value As String) As TRANSRow
            Try
                Return CType(Me.Select("REFN = '" + value.Replace("'", "''") + "'")(0), TRANSRow)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Class

#End Region

End Class
