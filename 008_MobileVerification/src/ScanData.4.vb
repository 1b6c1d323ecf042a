' Loads and saves one scanned transaction as a tab-separated text file, and holds the typed rows
' for its detail, line and site tables. LoadFile clears DETAIL and LINES and splits the file into
' CR LF lines. It passes each line to ParseLine, which turns DT records into DETAIL rows and LI
' records into LINES rows tied to the most recent DT's name, site and bin. DETAILTOTAL is then
' rebuilt from DETAIL. SaveFile writes an HD header from the transaction's own columns, and
' DETAILRow.Save writes a DT line and then has LINES append that detail's LI lines. DETAILRow also
' moves quantities between units through its conversion factor, capping each change at what is
' available.
Imports System.Text
Imports System.IO

Partial Public Class ScanData
    Inherits Global.System.Data.DataSet

    Partial Public Class TRANSRow
        Inherits Global.System.Data.DataRow

        ''' <summary>
        ''' Rebuilds DETAIL and LINES for this transaction from its text file. The DETAIL totals are
        ''' rebuilt only if the file is read and every line parses; a file that cannot be read or a
        ''' bad line throws out of this method after the flag is reset.
        ''' </summary>
        Public Sub LoadFile()
            ' Set for the whole load and cleared in the Finally below, so code that checks
            ' m_loading can tell rows are being added from the file rather than by the user, even
            ' when an error escapes.
            m_loading = True
            Try
                ' CurRow and m_litype are set before any row is added, so code run while rows are
                ' added already sees this transaction and its MODE.
                CurRow = Me
                m_litype = New LineItemDetailType(MODE)
                ' A reload replaces the tables rather than appending to them. When the file cannot
                ' be read, both tables are left empty and the error is passed on, so no screen
                ' opens on them and no save overwrites the file with them.
                CType(Table.DataSet, ScanData).LINES.Rows.Clear()
                CType(Table.DataSet, ScanData).DETAIL.Rows.Clear()

                ' These start as Nothing and empty; name is passed ByRef to ParseLine so it
                ' carries the last DT record's NAME from one line to the next.
                Dim LineParts() As String = Nothing
                Dim line As String = Nothing
                Dim name As String = String.Empty

                ' Read from the Text File.  
                Dim sr As StreamReader = Nothing
                Try
                    sr = New StreamReader(FILENAME)
                    ' The whole file is read at once and split only on CR LF, which is what
                    ' SaveFile writes. A trailing CR LF yields a final empty element, which
                    ' ParseLine skips.
                    LineParts = Split(sr.ReadToEnd(), vbCrLf)
                Catch ex As Exception
                    ' Rethrows with the original stack after the Finally below has run, so the
                    ' caller sees the real open or read error.
                    Throw
                Finally
                    Try
                        ' If the StreamReader constructor threw, sr is still Nothing and Close
                        ' raises an exception. The empty Catch swallows it so the original error
                        ' is the one that propagates.
                        sr.Close()
                        sr = Nothing
                    Catch oEx2 As Exception
                    End Try
                End Try

                ' A failure to open or read the file has thrown above, so LineParts is set here.
                If Not LineParts Is Nothing Then
                    For Each line In LineParts
                        ' Lines are parsed in file order, and that order matters: each LI line is
                        ' attached to the DT line most recently parsed.
                        ParseLine(line, name)
                    Next
                End If
            Finally
                m_loading = False
            End Try
            ' Runs after m_loading is cleared. It is not reached if the read or ParseLine threw.
            CType(Table.DataSet, ScanData).DETAILTOTAL.LoadFromDetail(CurrentSite)
        End Sub

        Private Sub ParseLine(ByVal line As String, ByRef name As String)
            ' Blank lines, including the empty element left by the final CR LF, are ignored.
            If line.Length = 0 Then
                Exit Sub
            End If
            ' Fields are tab-separated. Field 0 is the record type, compared case-insensitively.
            ' Any other type, such as the HD header that SaveFile writes, matches no Case and is
            ' skipped.
            Dim st() As String = line.Split(vbTab)
            ' Static locals keep their values between calls on this row, so LI lines pick up the
            ' site and bin of the DT line before them. Every DT line sets both again, to its own
            ' field or to empty.
            Static sitename As String = String.Empty
            Static binname As String = String.Empty
            Select Case st(0).ToUpper
                Case "DT"
                    Dim doser As Boolean
                    Try
                        ' The text is converted to Boolean by VB rules. A missing field (index out
                        ' of range) or text that does not convert falls to the Catch, so older or
                        ' shorter DT lines take the mode's default. The same pattern covers fields
                        ' 8 to 13.
                        doser = st(7)
                    Catch
                        doser = LIMode.IsSerial
                    End Try
                    Dim dolot As Boolean
                    Try
                        dolot = st(8)
                    Catch
                        dolot = LIMode.IsLot
                    End Try
                    Dim dounit As String
                    Try
                        dounit = st(9)
                    Catch
                        dounit = ScanData.DEFAULTUNIT
                    End Try
                    Try
                        sitename = st(10)
                    Catch
                        sitename = String.Empty
                    End Try
                    Dim docnv As Double
                    Try
                        ' Field 11 is the unit conversion factor that DETAILRow later divides by;
                        ' a missing field defaults it to 1, which makes it neutral.
                        docnv = st(11)
                    Catch
                        docnv = 1
                    End Try
                    Dim doshrt As String
                    Try
                        ' The short name is not stored in the file but is derived from field 1 on
                        ' each load; for example, "A:B:C" gives "C".
                        doshrt = GetSName(st(1))
                    Catch
                        doshrt = String.Empty
                    End Try
                    Dim doqty As Integer
                    Try
                        ' Field 12 holds SQTY. When it is absent or fails to convert, the QTY
                        ' field is used instead, rounded by CInt; for example, "7.5" gives 8. If
                        ' field 5 also fails, the exception leaves ParseLine and LoadFile.
                        doqty = CInt(st(12))
                    Catch
                        doqty = CInt(st(5))
                    End Try
                    Try
                        binname = st(13)
                    Catch
                        binname = String.Empty
                    End Try
' ***** If using LOT then we can't be serial controlled
                    If dolot Then doser = False
                    ' Fields 1 to 6 are read without fallbacks, so a DT line with fewer than seven
                    ' fields, or a non-numeric QTY or CNT, throws out of LoadFile. The new row's
                    ' NAME is returned through name for the LI lines that follow.
                    name = CType(Table.DataSet, ScanData).DETAIL.AddDETAILRow(st(1), st(2), st(3), st(4), CDec(st(5)), CDec(st(6)), doser, dolot, dounit, sitename, doshrt, docnv, doqty, binname).NAME
                Case "LI"
                    ' An LI line carries only a value and a count; name, site and bin come from
                    ' the preceding DT line. An LI line before any DT gets the empty name and
                    ' whatever site and bin the Static locals still hold.
                    CType(Table.DataSet, ScanData).LINES.AddLINESRow(name, st(1), CDec(st(2)), sitename, binname)
            End Select
        End Sub

        Public Shared Function GetSName(ByVal n As String) As String
            ' LastIndexOf gives -1 when there is no colon, so ColonAt is 0 and n is returned
            ' whole. "AB:" gives ColonAt 3, equal to the length, so Substring returns an empty
            ' string. ":X" gives "X".
            Dim ColonAt As Integer = n.LastIndexOf(":"c) + 1
            If ColonAt > 0 AndAlso ColonAt <= n.Length Then
                Return n.Substring(ColonAt)
            Else
                Return n
            End If
        End Function

        Public Sub SaveFile()
            ' Runs before any text is built, so whatever it changes in DETAIL is what gets
            ' written.
            CType(Table.DataSet, ScanData).DETAIL.UpdateStatus()
            ' Save data in a Text File.  
            Dim sb As New StringBuilder("HD")
            sb.Append(vbTab)
            sb.Append(TXNID)
            sb.Append(vbTab)
            sb.Append(REFN)
            sb.Append(vbTab)
            sb.Append(WHO)
            sb.Append(vbTab)
            sb.Append(TDATE)
            sb.Append(vbTab)
            sb.Append(STATUS)
            sb.Append(vbTab)
            sb.Append(MODE)
            sb.Append(vbTab)
            sb.Append(QTYPAT)
            sb.Append(vbCrLf)
            ' Appends the detail records after the header. All text is built in memory before the
            ' file is opened, so an exception here leaves the existing file untouched.
            CType(Table.DataSet, ScanData).DETAIL.Save(sb)
            Dim sw As StreamWriter = Nothing
            Try
                ' False overwrites the file with the full current content. An open or write
                ' failure reaches the caller, so the check is not taken as saved.
                sw = New StreamWriter(FILENAME, False)
                sw.Write(sb.ToString)
            Catch ex As Exception
                Throw
            Finally
                Try
                    ' As in LoadFile, a failed constructor leaves sw as Nothing; the exception
                    ' from Close is swallowed so the write error is what the caller sees.
                    sw.Close()
                    sw = Nothing
                Catch
                End Try
            End Try
        End Sub
    End Class

    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Public Class DETAILRow
        Inherits Global.System.Data.DataRow
        
        ''' <summary>
        ''' The owning table, cached at construction so each accessor can reach its column objects
        ''' without a cast.
        ''' </summary>
        Private tableDETAIL As DETAILDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableDETAIL = CType(Me.Table,DETAILDataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property NAME() As String
            Get
                ' Unlike most columns here, NAME, SITE and BIN have no DBNull guard; a null value
                ' surfaces as the plain cast exception rather than a StrongTypingException.
                Return CType(Me(Me.tableDETAIL.NAMEColumn),String)
            End Get
            Set
                Me(Me.tableDETAIL.NAMEColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property BAR() As String
            Get
                Try 
                    ' A DBNull value fails the cast, and the accessor rethrows it as a
                    ' StrongTypingException that names the column. Callers test IsBARNull first
                    ' when a null is possible; the same pattern applies to the other guarded
                    ' columns.
                    Return CType(Me(Me.tableDETAIL.BARColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'BAR' in table 'DETAIL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAIL.BARColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property DSC() As String
            Get
                Try 
                    Return CType(Me(Me.tableDETAIL.DSCColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'DSC' in table 'DETAIL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAIL.DSCColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property LOC() As String
            Get
                Try 
                    Return CType(Me(Me.tableDETAIL.LOCColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LOC' in table 'DETAIL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAIL.LOCColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property QTY() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDETAIL.QTYColumn),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'QTY' in table 'DETAIL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAIL.QTYColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property CNT() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDETAIL.CNTColumn),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'CNT' in table 'DETAIL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAIL.CNTColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property SER() As Boolean
            Get
                Try 
                    Return CType(Me(Me.tableDETAIL.SERColumn),Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SER' in table 'DETAIL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAIL.SERColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property LOT() As Boolean
            Get
                Try 
                    Return CType(Me(Me.tableDETAIL.LOTColumn),Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LOT' in table 'DETAIL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAIL.LOTColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property UNT() As String
            Get
                Try 
                    Return CType(Me(Me.tableDETAIL.UNTColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'UNT' in table 'DETAIL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAIL.UNTColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property SITE() As String
            Get
                Return CType(Me(Me.tableDETAIL.SITEColumn),String)
            End Get
            Set
                Me(Me.tableDETAIL.SITEColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property SHRT() As String
            Get
                Try 
                    Return CType(Me(Me.tableDETAIL.SHRTColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SHRT' in table 'DETAIL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAIL.SHRTColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property UCNV() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDETAIL.UCNVColumn),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'UCNV' in table 'DETAIL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAIL.UCNVColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property SQTY() As Decimal
            Get
                Try 
                    Return CType(Me(Me.tableDETAIL.SQTYColumn),Decimal)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'SQTY' in table 'DETAIL' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableDETAIL.SQTYColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property BIN() As String
            Get
                Return CType(Me(Me.tableDETAIL.BINColumn),String)
            End Get
            Set
                Me(Me.tableDETAIL.BINColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsBARNull() As Boolean
            ' True when the column holds DBNull; pairs with SetBARNull, which stores DBNull so the
            ' getter above will throw until a value is set again.
            Return Me.IsNull(Me.tableDETAIL.BARColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetBARNull()
            Me(Me.tableDETAIL.BARColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsDSCNull() As Boolean
            Return Me.IsNull(Me.tableDETAIL.DSCColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetDSCNull()
            Me(Me.tableDETAIL.DSCColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsLOCNull() As Boolean
            Return Me.IsNull(Me.tableDETAIL.LOCColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetLOCNull()
            Me(Me.tableDETAIL.LOCColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsQTYNull() As Boolean
            Return Me.IsNull(Me.tableDETAIL.QTYColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetQTYNull()
            Me(Me.tableDETAIL.QTYColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsCNTNull() As Boolean
            Return Me.IsNull(Me.tableDETAIL.CNTColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetCNTNull()
            Me(Me.tableDETAIL.CNTColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsSERNull() As Boolean
            Return Me.IsNull(Me.tableDETAIL.SERColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetSERNull()
            Me(Me.tableDETAIL.SERColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsLOTNull() As Boolean
            Return Me.IsNull(Me.tableDETAIL.LOTColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetLOTNull()
            Me(Me.tableDETAIL.LOTColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsUNTNull() As Boolean
            Return Me.IsNull(Me.tableDETAIL.UNTColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetUNTNull()
            Me(Me.tableDETAIL.UNTColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsSHRTNull() As Boolean
            Return Me.IsNull(Me.tableDETAIL.SHRTColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetSHRTNull()
            Me(Me.tableDETAIL.SHRTColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsUCNVNull() As Boolean
            Return Me.IsNull(Me.tableDETAIL.UCNVColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetUCNVNull()
            Me(Me.tableDETAIL.UCNVColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsSQTYNull() As Boolean
            Return Me.IsNull(Me.tableDETAIL.SQTYColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetSQTYNull()
            Me(Me.tableDETAIL.SQTYColumn) = Global.System.Convert.DBNull
        End Sub

        Public Sub Save(ByVal sb As StringBuilder)
            ' Field order matches what ParseLine reads: NAME, BAR, DSC, LOC, QTY, CNT, SER, LOT,
            ' UNT, SITE, UCNV, SQTY, BIN at indexes 1 to 13. SHRT is not written because the
            ' loader derives it from NAME.
            sb.Append("DT")
            sb.Append(vbTab)
            ' Any guarded column that holds DBNull throws here part-way through, which aborts
            ' SaveFile before the file is opened.
            sb.Append(NAME)
            sb.Append(vbTab)
            sb.Append(BAR)
            sb.Append(vbTab)
            sb.Append(DSC)
            sb.Append(vbTab)
            sb.Append(LOC)
            sb.Append(vbTab)
            ' Decimal values are written through Single, so the file holds the Single's string
            ' form of each quantity.
            sb.Append(CSng(QTY))
            sb.Append(vbTab)
            sb.Append(CSng(CNT))
            sb.Append(vbTab)
            sb.Append(SER)
            sb.Append(vbTab)
            sb.Append(LOT)
            sb.Append(vbTab)
            sb.Append(UNT)
            sb.Append(vbTab)
            sb.Append(SITE)
            sb.Append(vbTab)
            sb.Append(CSng(UCNV))
            sb.Append(vbTab)
            sb.Append(CSng(SQTY))
            sb.Append(vbTab)
            sb.Append(BIN)
            sb.Append(vbCrLf)
            ' The LI lines follow their DT line at once because the loader attaches each LI line
            ' to the DT line before it. NAME, SITE and BIN are passed here since LINESRow.Save
            ' does not write them.
            CType(Table.DataSet, ScanData).LINES.Save(sb, NAME, SITE, BIN)
        End Sub
        Public Function BorrowQty(ByVal bqty As Decimal, ByVal bcnv As Decimal) As Decimal
            ' The amount still uncounted, QTY minus CNT, is converted into the caller's units. For
            ' example, with QTY 10, CNT 4, UCNV 12 and bcnv 1, avail is 72. bcnv and UCNV must be
            ' nonzero, because Decimal division by zero throws.
            Dim avail As Decimal = ((QTY - CNT) * UCNV) / bcnv
            ' Clamping at zero means a row already counted past its quantity lends nothing.
            If avail < 0 Then
                avail = 0
            End If
            If bqty > avail Then
                bqty = avail
            End If
            ' The capped request is converted back to this row's units. Continuing the example, a
            ' request of 100 is capped to 72, which gives 6, so QTY drops to 4 and 72 is returned
            ' in the caller's units.
            avail = (bqty * bcnv) / UCNV
            QTY = QTY - avail
            ' The return value is in the caller's units and may be less than bqty, so the caller
            ' learns how much it actually got.
            Return ((avail * UCNV) / bcnv)
        End Function
        Public Sub ReturnQty(ByVal rqty As Decimal, ByVal rcnv As Decimal)
            ' The inverse of BorrowQty: the amount in rcnv units is converted to this row's units
            ' and added straight to QTY, with no cap. For example, 24 at rcnv 1 with UCNV 12 adds
            ' 2.
            AddQty((rqty * rcnv) / UCNV)
        End Sub
        Public Sub AddQty(ByVal aqty As Decimal)
            QTY = QTY + aqty
        End Sub
        Public Function AddScan(ByVal bqty As Decimal, ByVal bcnv As Decimal) As Decimal
            ' The same capacity test as BorrowQty, but the amount taken goes to CNT instead of
            ' leaving QTY. For example, QTY 5, CNT 2 and both factors 1 allow 3, so a scan of 4
            ' raises CNT to 5 and returns 3.
            Dim avail As Decimal = ((QTY - CNT) * UCNV) / bcnv
            If avail < 0 Then
                avail = 0
            End If
            If bqty > avail Then
                bqty = avail
            End If
            avail = (bqty * bcnv) / UCNV
            CNT = CNT + avail
            Return ((avail * UCNV) / bcnv)
        End Function
        Public Function RemoveScan(ByVal bqty As Decimal, ByVal bcnv As Decimal) As Decimal
            ' Only what has been counted can be removed, so the cap is CNT alone converted to the
            ' caller's units. For example, CNT 2, UCNV 12 and bcnv 6 give 4, and a request of 10
            ' lowers CNT by 2 and returns 4.
            Dim avail As Decimal = (CNT * UCNV) / bcnv
            If avail < 0 Then
                avail = 0
            End If
            If bqty > avail Then
                bqty = avail
            End If
            avail = (bqty * bcnv) / UCNV
            CNT = CNT - avail
            Return ((avail * UCNV) / bcnv)
        End Function
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Public Class LINESRow
        Inherits Global.System.Data.DataRow
        
        ''' <summary>
        ''' The owning LINES table, cached at construction for column lookups.
        ''' </summary>
        Private tableLINES As LINESDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableLINES = CType(Me.Table,LINESDataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property NAME() As String
            Get
                Return CType(Me(Me.tableLINES.NAMEColumn),String)
            End Get
            Set
                Me(Me.tableLINES.NAMEColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property VALUE() As String
            Get
                Return CType(Me(Me.tableLINES.VALUEColumn),String)
            End Get
            Set
                Me(Me.tableLINES.VALUEColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property CNT() As Decimal
            Get
                Return CType(Me(Me.tableLINES.CNTColumn),Decimal)
            End Get
            Set
                Me(Me.tableLINES.CNTColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property SITE() As String
            Get
                Return CType(Me(Me.tableLINES.SITEColumn),String)
            End Get
            Set
                Me(Me.tableLINES.SITEColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property BIN() As String
            Get
                Return CType(Me(Me.tableLINES.BINColumn),String)
            End Get
            Set
                Me(Me.tableLINES.BINColumn) = value
            End Set
        End Property

        Public Sub Save(ByVal sb As StringBuilder)
            ' Only VALUE and CNT are written; the record's name, site and bin are implied by the
            ' DT line it follows. ParseLine reads them back as fields 1 and 2.
            sb.Append("LI")
            sb.Append(vbTab)
            sb.Append(VALUE)
            sb.Append(vbTab)
            sb.Append(CSng(CNT))
            sb.Append(vbCrLf)
        End Sub
        ''' <summary>
        ''' Hands this row's NAME, SITE and BIN to the table's SumQty. The function has no As
        ''' clause, so callers get an Object back.
        ''' </summary>
        Public Function GetSumQty()
            Return CType(Table, LINESDataTable).SumQty(NAME, SITE, BIN)
        End Function
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Public Class SitesRow
        Inherits Global.System.Data.DataRow
        
        ''' <summary>
        ''' The owning Sites table, cached at construction; Name, ONT and ORD are guarded against
        ''' DBNull while SITE is not.
        ''' </summary>
        Private tableSites As SitesDataTable
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableSites = CType(Me.Table,SitesDataTable)
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property SITE() As String
            Get
                Return CType(Me(Me.tableSites.SITEColumn),String)
            End Get
            Set
                Me(Me.tableSites.SITEColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property Name() As String
            Get
                Try 
                    Return CType(Me(Me.tableSites.NameColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'NAME' in table 'SITES' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSites.NameColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property ONT() As Boolean
            Get
                Try 
                    Return CType(Me(Me.tableSites.ONTColumn),Boolean)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ONT' in table 'SITES' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSites.ONTColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property ORD() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableSites.ORDColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ORD' in table 'SITES' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableSites.ORDColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsNameNull() As Boolean
            Return Me.IsNull(Me.tableSites.NameColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetNameNull()
            Me(Me.tableSites.NameColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsONTNull() As Boolean
            Return Me.IsNull(Me.tableSites.ONTColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetONTNull()
            Me(Me.tableSites.ONTColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Function IsORDNull() As Boolean
            Return Me.IsNull(Me.tableSites.ORDColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Sub SetORDNull()
            Me(Me.tableSites.ORDColumn) = Global.System.Convert.DBNull
        End Sub
    End Class
    
    '''<summary>
    '''Represents strongly named DataRow class.
    '''</summary>
    Partial Public Class DETAILTOTALRow
        Inherits Global.System.Data.DataRow
        
        ''' <summary>
        ''' The owning DETAILTOTAL table, cached at construction like the other row classes.
        ''' </summary>
        Private tableDETAILTOTAL As DETAILTOTALDataTable
        
        ''' <summary>
        ''' Per-row events that callers can attach to through AddHandler; their handler signatures
        ''' come from the QtyChangedEventHandler and CntChangedEventHandler delegate types.
        ''' </summary>
        Public Event QtyChanged As QtyChangedEventHandler
        Public Event CntChanged As CntChangedEventHandler
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Friend Sub New(ByVal rb As Global.System.Data.DataRowBuilder)
            MyBase.New(rb)
            Me.tableDETAILTOTAL = CType(Me.Table,DETAILTOTALDataTable)
        End Sub
    End Class
    
End Class
