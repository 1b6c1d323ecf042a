' Strongly typed row classes for the DETAILTOTAL and BINS tables expose each column as a typed
' property. For nullable columns, reading a DBNull value raises StrongTypingException, and a pair
' of IsXNull/SetXNull methods lets callers test or clear the column first. DETAILTOTAL rows hang
' under a BINS row through the "BINORDER" relation, and BINSRow walks the same relation back to
' its children. DETAILTOTALRow also carries behaviour: it combines its SER and LOT flags with the
' shared ScanData.m_litype settings to choose prompting and label text, and it pushes count resets
' and flag changes onto matching DETAIL and LINES rows by building NAME filters. Row-change event
' argument classes and handler delegates follow for six tables, and a separate DesignerUtil class
' inspects the core library assembly's full name.
Partial Public Class ScanData
    Inherits Global.System.Data.DataSet
    
    Partial Public Class DETAILTOTALRow
        Inherits Global.System.Data.DataRow
        
        ''' <summary>
        ''' NAME has no Try/Catch and no IsNAMENull/SetNAMENull pair. A DBNull value here therefore
        ''' surfaces as a plain InvalidCastException from the cast, not a StrongTypingException.
        ''' Every filter that ClearCount, UpdateSer and UpdateLot build reads this property.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property NAME() As String
            Get
                Return CType(Me(Me.tableDETAILTOTAL.NAMEColumn),String)
            End Get
            Set
                Me(Me.tableDETAILTOTAL.NAMEColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property BAR() As String
            Get
                ' Casting DBNull to String throws InvalidCastException, and this block rethrows it
                ' as StrongTypingException naming the column, keeping the original as the inner
                ' exception. Callers that may meet an empty column should check IsBARNull first.
                Try 
                    Return CType(Me(Me.tableDETAILTOTAL.BARColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'BAR' in table 'DETAILTOTAL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAILTOTAL.BARColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property DSC() As String
            Get
                Try 
                    Return CType(Me(Me.tableDETAILTOTAL.DSCColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'DSC' in table 'DETAILTOTAL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAILTOTAL.DSCColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property LOC() As String
            Get
                Try 
                    Return CType(Me(Me.tableDETAILTOTAL.LOCColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LOC' in table 'DETAILTOTAL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAILTOTAL.LOCColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' QTY is read as Decimal, so a column holding DBNull throws. Use IsQTYNull before reading
        ''' a row that may not have been filled.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property QTY() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDETAILTOTAL.QTYColumn),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'QTY' in table 'DETAILTOTAL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAILTOTAL.QTYColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' CNT is the column that ClearCount sets to 0 on this row after adjusting the matching
        ''' DETAIL rows.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property CNT() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDETAILTOTAL.CNTColumn),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'CNT' in table 'DETAILTOTAL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAILTOTAL.CNTColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' SER is read by isAutoPrompt and IsSer, and written by UpdateSer. Reading it when the
        ''' column is DBNull throws StrongTypingException, so those properties can throw unless the
        ''' m_litype check short-circuits first.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property SER() As Boolean
            Get
                Try 
                    Return CType(Me(Me.tableDETAILTOTAL.SERColumn),Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SER' in table 'DETAILTOTAL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAILTOTAL.SERColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' LOT is the lot-tracking counterpart of SER, read by isAutoPrompt and IsLot and written
        ''' by UpdateLot.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property LOT() As Boolean
            Get
                Try 
                    Return CType(Me(Me.tableDETAILTOTAL.LOTColumn),Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LOT' in table 'DETAILTOTAL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAILTOTAL.LOTColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property UNT() As String
            Get
                Try 
                    Return CType(Me(Me.tableDETAILTOTAL.UNTColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'UNT' in table 'DETAILTOTAL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAILTOTAL.UNTColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property SHRT() As String
            Get
                Try 
                    Return CType(Me(Me.tableDETAILTOTAL.SHRTColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SHRT' in table 'DETAILTOTAL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAILTOTAL.SHRTColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' UCNV is a Decimal column on the total row. ClearCount passes the DETAIL row's own UCNV,
        ''' not this one, to ReturnQty.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property UCNV() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDETAILTOTAL.UCNVColumn),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'UCNV' in table 'DETAILTOTAL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAILTOTAL.UCNVColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' Like NAME, BIN has no null guard or IsNull pair, so reading DBNull throws
        ''' InvalidCastException directly.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property BIN() As String
            Get
                Return CType(Me(Me.tableDETAILTOTAL.BINColumn),String)
            End Get
            Set
                Me(Me.tableDETAILTOTAL.BINColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' ORD is read as Integer. The null pair is IsORDNull/SetORDNull.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property ORD() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableDETAILTOTAL.ORDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ORD' in table 'DETAILTOTAL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAILTOTAL.ORDColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' The parent is looked up through the "BINORDER" relation. GetParentRow gives Nothing when
        ''' no BINS row matches the key. The setter copies the parent's key values into this row's
        ''' relation columns.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property BINSRow() As BINSRow
            Get
                Return CType(Me.GetParentRow(Me.Table.ParentRelations("BINORDER")),BINSRow)
            End Get
            Set
                Me.SetParentRow(value, Me.Table.ParentRelations("BINORDER"))
            End Set
        End Property
        
        ''' <summary>
        ''' Testing this before reading BAR avoids the StrongTypingException thrown by its getter.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsBARNull() As Boolean
            Return Me.IsNull(Me.tableDETAILTOTAL.BARColumn)
        End Function
        
        ''' <summary>
        ''' Convert.DBNull is DBNull.Value, so the column becomes null and a later read of BAR
        ''' throws until a value is assigned.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetBARNull()
            Me(Me.tableDETAILTOTAL.BARColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsDSCNull() As Boolean
            Return Me.IsNull(Me.tableDETAILTOTAL.DSCColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetDSCNull()
            Me(Me.tableDETAILTOTAL.DSCColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsLOCNull() As Boolean
            Return Me.IsNull(Me.tableDETAILTOTAL.LOCColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetLOCNull()
            Me(Me.tableDETAILTOTAL.LOCColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsQTYNull() As Boolean
            ' Use this before QTY to tell an unset quantity from an exception.
            Return Me.IsNull(Me.tableDETAILTOTAL.QTYColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetQTYNull()
            Me(Me.tableDETAILTOTAL.QTYColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsCNTNull() As Boolean
            ' Use this before reading CNT when the row may have been created without a count.
            Return Me.IsNull(Me.tableDETAILTOTAL.CNTColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetCNTNull()
            Me(Me.tableDETAILTOTAL.CNTColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsSERNull() As Boolean
            ' isAutoPrompt and IsSer read SER without this check, so a null SER makes them throw
            ' whenever their m_litype flag is set.
            Return Me.IsNull(Me.tableDETAILTOTAL.SERColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetSERNull()
            Me(Me.tableDETAILTOTAL.SERColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsLOTNull() As Boolean
            Return Me.IsNull(Me.tableDETAILTOTAL.LOTColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetLOTNull()
            Me(Me.tableDETAILTOTAL.LOTColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsUNTNull() As Boolean
            Return Me.IsNull(Me.tableDETAILTOTAL.UNTColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetUNTNull()
            Me(Me.tableDETAILTOTAL.UNTColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsSHRTNull() As Boolean
            Return Me.IsNull(Me.tableDETAILTOTAL.SHRTColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetSHRTNull()
            Me(Me.tableDETAILTOTAL.SHRTColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsUCNVNull() As Boolean
            Return Me.IsNull(Me.tableDETAILTOTAL.UCNVColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetUCNVNull()
            Me(Me.tableDETAILTOTAL.UCNVColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsORDNull() As Boolean
            Return Me.IsNull(Me.tableDETAILTOTAL.ORDColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetORDNull()
            Me(Me.tableDETAILTOTAL.ORDColumn) = Global.System.Convert.DBNull
        End Sub
        
        ''' <summary>
        ''' The event passes no arguments (QtyChangedEventHandler takes none). A handler must keep
        ''' its own reference to the row it subscribed to.
        ''' </summary>
        Public Sub OnQtyChanged()
            RaiseEvent QtyChanged()
        End Sub
        
        ''' <summary>
        ''' Like OnQtyChanged, this only raises the event. Nothing in this class calls it when CNT
        ''' is assigned, so callers raise it after changing the count.
        ''' </summary>
        Public Sub OnCntChanged()
            RaiseEvent CntChanged()
        End Sub

        Public ReadOnly Property isAutoPrompt() As Boolean
            Get
                ' AndAlso binds tighter than OrElse, so this reads IsAutoPrompt AND ((SER AND
                ' IsSerial) OR (LOT AND IsLot)). Example: IsAutoPrompt True, SER False, LOT True,
                ' IsLot True gives True. When IsAutoPrompt is False, neither SER nor LOT is read.
                If (ScanData.m_litype.IsAutoPrompt) AndAlso (SER AndAlso ScanData.m_litype.IsSerial _
                 OrElse LOT AndAlso ScanData.m_litype.IsLot) Then Return True
                Return False
            End Get
        End Property

        Public ReadOnly Property DetailText() As String
            Get
                ' Lot is tested before serial, so a row where both IsLot and IsSer are true is
                ' labelled "Lot #". When neither is true, the label falls back to "Detail".
                If IsLot Then Return "Lot #"
                If IsSer Then Return "Serial #"
                Return "Detail"
            End Get
        End Property

        Public ReadOnly Property IsSer() As Boolean
            Get
                ' The shared m_litype.IsSerial flag is tested first. The row's SER column, which
                ' throws on DBNull, is read only when serial tracking is enabled globally.
                If ScanData.m_litype.IsSerial AndAlso SER Then Return True
                Return False
            End Get
        End Property

        Public ReadOnly Property IsLot() As Boolean
            Get
                ' This mirrors IsSer. The global IsLot flag gates the read of this row's LOT
                ' column.
                If ScanData.m_litype.IsLot AndAlso LOT Then Return True
                Return False
            End Get
        End Property

        ''' <summary>
        ''' ClearCount runs in two modes, chosen by whether site is empty. Empty site zeroes CNT on
        ''' every DETAIL row with this NAME. Otherwise it resets one DETAIL row keyed by
        ''' NAME/site/binName and moves any surplus quantity back to the DETAIL row with empty site
        ''' and bin. In both modes it then zeroes this row's CNT and deletes the LINES rows matched
        ''' by the filter held in site.
        ''' </summary>
        Public Sub ClearCount(ByVal site As String, ByVal binName As String)
            If String.IsNullOrEmpty(site) Then
                ' The site parameter is reused to hold the Select filter. Doubling single quotes
                ' keeps a name containing an apostrophe a valid string literal in the filter
                ' expression.
                site = "NAME = '" & NAME.Replace("'", "''") & "'"
                For Each det As ScanData.DETAILRow In DirectCast(Table.DataSet, ScanData).DETAIL.Select(site)
                    det.CNT = 0
                Next det
            Else
                ' The DETAIL row for this exact name, site and bin is looked up before site is
                ' overwritten with the filter text. Both lookups must come before the overwrite.
                Dim det As ScanData.DETAILRow = _
                 DirectCast(Table.DataSet, ScanData).DETAIL.FindByNAMESITEBIN(NAME, site, binName)
                ' exDet is the DETAIL row with empty site and bin for this name, the row that
                ' receives returned quantity. When it is absent, no quantity is moved.
                Dim exDet As ScanData.DETAILRow = _
                 DirectCast(Table.DataSet, ScanData).DETAIL.FindByNAMESITEBIN(NAME, String.Empty, String.Empty)
                ' This filter narrows the LINES deletion below to the given site and bin. In the
                ' empty-site mode the filter matches on NAME alone.
                site = "NAME = '" & NAME.Replace("'", "''") & "' AND SITE = '" & Replace(site, "'", "''") & "' AND BIN = '" & Replace(binName, "'", "''") & "'"
                If Not (det Is Nothing) Then
                    ' Quantity is returned only when det holds more than SQTY. Example: QTY 10,
                    ' SQTY 4 calls ReturnQty(6, det.UCNV), then sets QTY to 4 and CNT to 0. With
                    ' QTY 10 and SQTY 0, all 10 go back and the row is deleted.
                    If det.QTY > det.SQTY AndAlso exDet IsNot Nothing Then
                        exDet.ReturnQty(det.QTY - det.SQTY, det.UCNV)
                        If det.SQTY <> 0 Then
                            det.QTY = det.SQTY
                            det.CNT = 0
                        Else
                            det.Delete()
                        End If
                    Else
                        ' When nothing exceeds SQTY, or exDet is Nothing, only the count is
                        ' cleared and QTY stays unchanged.
                        det.CNT = 0
                    End If
                End If
            End If
            ' This total row's count is cleared in both modes, after the DETAIL rows are handled.
            CNT = 0
            ' Select returns an array of matching rows, so deleting rows inside the loop does not
            ' disturb the iteration.
            For Each line As ScanData.LINESRow In DirectCast(Table.DataSet, ScanData).LINES.Select(site)
                ' Delete marks a committed row as Deleted until changes are accepted, and removes
                ' a newly added row at once.
                line.Delete()
            Next line
        End Sub

        ''' <summary>
        ''' The total row's SER and every DETAIL row with the same NAME get the same value, keeping
        ''' the flags consistent. The filter escapes quotes the same way ClearCount does.
        ''' </summary>
        Public Sub UpdateSer(ByVal enabled As Boolean)
            SER = enabled
            For Each det As ScanData.DETAILRow In DirectCast(Table.DataSet, ScanData).DETAIL.Select("Name = '" & NAME.Replace("'", "''") & "'")
                det.SER = enabled
            Next det
        End Sub

        ''' <summary>
        ''' This works like UpdateSer for the LOT flag. It has no effect on IsLot unless
        ''' m_litype.IsLot is also set.
        ''' </summary>
        Public Sub UpdateLot(ByVal enabled As Boolean)
            LOT = enabled
            For Each det As ScanData.DETAILRow In DirectCast(Table.DataSet, ScanData).DETAIL.Select("Name = '" & NAME.Replace("'", "''") & "'")
                det.LOT = enabled
            Next det
        End Sub

        ''' <summary>
        ''' Both handler delegates take no parameters, matching the argument-less RaiseEvent calls
        ''' above.
        ''' </summary>
        Public Delegate Sub CntChangedEventHandler()

        Public Delegate Sub QtyChangedEventHandler()
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Public Class BINSRow
        Inherits Global.System.Data.DataRow
        
        ''' <summary>
        ''' The typed table is cached once in the constructor. Every column accessor below reads its
        ''' DataColumn objects through it.
        ''' </summary>
        Private tableBINS As BINSDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableBINS = CType(Me.Table,BINSDataTable)
        End Sub
        
        ''' <summary>
        ''' BIN has no null guard, unlike SITE, NAME and ORD, so a DBNull here throws
        ''' InvalidCastException directly.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property BIN() As String
            Get
                Return CType(Me(Me.tableBINS.BINColumn),String)
            End Get
            Set
                Me(Me.tableBINS.BINColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property SITE() As String
            Get
                ' Reading a DBNull SITE is reported as StrongTypingException. IsSITENull lets
                ' callers avoid it.
                Try 
                    Return CType(Me(Me.tableBINS.SITEColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SITE' in table 'BINS' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableBINS.SITEColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property NAME() As String
            Get
                Try 
                    Return CType(Me(Me.tableBINS.NAMEColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'NAME' in table 'BINS' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableBINS.NAMEColumn) = value
            End Set
        End Property
        
        ''' <summary>
        ''' ORD is read as Integer, and IsORDNull/SetORDNull manage its null state.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property ORD() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableBINS.ORDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ORD' in table 'BINS' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableBINS.ORDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsSITENull() As Boolean
            Return Me.IsNull(Me.tableBINS.SITEColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetSITENull()
            Me(Me.tableBINS.SITEColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsNAMENull() As Boolean
            Return Me.IsNull(Me.tableBINS.NAMEColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetNAMENull()
            Me(Me.tableBINS.NAMEColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsORDNull() As Boolean
            Return Me.IsNull(Me.tableBINS.ORDColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetORDNull()
            Me(Me.tableBINS.ORDColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function GetDETAILTOTALRows() As DETAILTOTALRow()
            ' When the table has no "BINORDER" child relation, the method returns an empty array:
            ' New DETAILTOTALRow(-1) {} has length zero. Callers can always loop over the result
            ' without a Nothing check.
            If (Me.Table.ChildRelations("BINORDER") Is Nothing) Then
                Return New DETAILTOTALRow(-1) {}
            Else
                ' The child rows through "BINORDER" are the DETAILTOTAL rows whose relation
                ' columns match this bin's key.
                Return CType(MyBase.GetChildRows(Me.Table.ChildRelations("BINORDER")),DETAILTOTALRow())
            End If
        End Function
    End Class
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class TRANSRowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As TRANSRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        ''' <summary>
        ''' The row and the DataRowAction (Add, Change, Delete and so on) are stored once and
        ''' exposed read-only, so handlers see the values fixed when the event was raised.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New(ByVal row As TRANSRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Row() As TRANSRow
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
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class DETAILRowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As DETAILRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        ''' <summary>
        ''' This is the DETAIL-table form of the same carrier. It pairs with
        ''' DETAILRowChangeEventHandler.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New(ByVal row As DETAILRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Row() As DETAILRow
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
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class LINESRowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As LINESRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        ''' <summary>
        ''' This carries a LINES row and its action. It pairs with LINESRowChangeEventHandler.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New(ByVal row As LINESRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Row() As LINESRow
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
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class SitesRowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As SitesRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        ''' <summary>
        ''' This carries a Sites row and its action for SitesRowChangeEventHandler.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New(ByVal row As SitesRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Row() As SitesRow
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
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class DETAILTOTALRowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As DETAILTOTALRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        ''' <summary>
        ''' This carries a DETAILTOTAL row, the class above, with its action for
        ''' DETAILTOTALRowChangeEventHandler.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New(ByVal row As DETAILTOTALRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Row() As DETAILTOTALRow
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
    
    '''<summary>
    '''Row event argument class
    '''</summary>
    Public Class BINSRowChangeEvent
        Inherits Global.System.EventArgs
        
        Private eventRow As BINSRow
        
        Private eventAction As Global.System.Data.DataRowAction
        
        ''' <summary>
        ''' This carries a BINS row and its action for BINSRowChangeEventHandler.
        ''' </summary>
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub New(ByVal row As BINSRow, ByVal action As Global.System.Data.DataRowAction)
            MyBase.New
            Me.eventRow = row
            Me.eventAction = action
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public ReadOnly Property Row() As BINSRow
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
    
    ''' <summary>
    ''' Each delegate takes the sender and the row-change argument class of the matching name, so
    ''' one table's handlers get that table's typed row.
    ''' </summary>
    Public Delegate Sub TRANSRowChangeEventHandler(ByVal sender As Object, ByVal e As TRANSRowChangeEvent)
    
    Public Delegate Sub DETAILRowChangeEventHandler(ByVal sender As Object, ByVal e As DETAILRowChangeEvent)
    
    Public Delegate Sub LINESRowChangeEventHandler(ByVal sender As Object, ByVal e As LINESRowChangeEvent)
    
    Public Delegate Sub SitesRowChangeEventHandler(ByVal sender As Object, ByVal e As SitesRowChangeEvent)
    
    Public Delegate Sub DETAILTOTALRowChangeEventHandler(ByVal sender As Object, ByVal e As DETAILTOTALRowChangeEvent)
    
    Public Delegate Sub BINSRowChangeEventHandler(ByVal sender As Object, ByVal e As BINSRowChangeEvent)
    
End Class

Namespace ScanDataUtil

    ''' <summary>
    ''' Both checks look at the assembly that defines Integer and compare the end of its upper-cased
    ''' full name with a fixed 16-character suffix.
    ''' </summary>
    Public Class DesignerUtil
        ''' <summary>
        ''' IsDesignTime returns True only when the suffix matches. The two suffixes differ, so
        ''' IsDesignTime and IsRunTime are never both True, though both can be False.
        ''' </summary>
        Public Shared Function IsDesignTime() As Boolean

            Dim coreAssembly As System.Reflection.Assembly = GetType(Integer).Assembly
            If Not coreAssembly Is Nothing Then
                ' Upper-casing the full name makes the comparison independent of its letter case.
                ' The fixed suffix is already upper case.
                If coreAssembly.FullName.ToUpper().EndsWith("B77A5C561934E089") Then Return True
            End If
            Return False

        End Function 'IsDesignTime

        ''' <summary>
        ''' This is the same test as IsDesignTime with a different suffix. False here does not imply
        ''' IsDesignTime is True.
        ''' </summary>
        Public Shared Function IsRunTime() As Boolean

            Dim coreAssembly As System.Reflection.Assembly = GetType(Integer).Assembly
            If Not coreAssembly Is Nothing Then
                If coreAssembly.FullName.ToUpper().EndsWith("969DB8053D3322AC") Then Return True
            End If
            Return False

        End Function 'IsRunTime

    End Class
End Namespace
