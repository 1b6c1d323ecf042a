Imports System.Drawing.Printing
Imports QBAccountBase

Namespace Verification

    ''' <summary>
    ''' Pick lists or packing slips of transactions, one transaction to a page (more pages when its
    ''' lines don't fit), as lines of text in a fixed-width font.
    ''' </summary>
    Public Class TxnPrintDocument
        Inherits PrintDocument

        ''' <summary>The text of each page.</summary>
        Public ReadOnly Pages As New List(Of List(Of String))
        ''' <summary>
        ''' A fixed-width font keeps the columns padded by Cols aligned on the page; Dispose
        ''' releases it.
        ''' </summary>
        Private ReadOnly m_font As New Font(FontFamily.GenericMonospace, 9)
        ''' <summary>
        ''' This is the index of the next page OnPrintPage draws, and OnBeginPrint resets it so
        ''' printing the same document again starts at the first page.
        ''' </summary>
        Private m_page As Integer
        Private Const LinesPerPage As Integer = 60

        ''' <summary>
        ''' All page text is built here, ahead of time, so the preview window and the printer draw
        ''' the same pages. PackList mode produces packing slips, and any other mode produces pick
        ''' lists.
        ''' </summary>
        Public Sub New(ByVal base As QBBaseClass, ByVal qbd As QBData, ByVal rows As List(Of QBData.TransactionRow), ByVal mode As MenuModeType, ByVal title As String)
            DocumentName = base.ProgramName & " - " & title
            For Each t As QBData.TransactionRow In rows
                Dim l As New List(Of String)
                Dim slip As Boolean = (mode = MenuModeType.PackList)
                l.Add(base.ProgramName)
                l.Add(If(slip, "Packing Slip", "Pick List") & " - " & base.TxnLong & " #" & Field(t, "RefN"))
                l.Add(base.Entity & ": " & Field(t, "Name"))
                If Not t.IsNull("DDate") Then l.Add(base.Date & ": " & t.DDate.ToShortDateString)
                If Not t.IsNull("ShipMethod") Then l.Add("Ship Via: " & t.ShipMethod)
                If slip Then
                    AddBlock(l, base.Address1 & " Address:", Field(t, "Address1"))
                    AddBlock(l, base.Address2 & " Address:", Field(t, "Address2"))
                    If base.HasPON AndAlso Not t.IsNull("PON") Then l.Add("PO #: " & t.PON)
                End If
                l.Add(String.Empty)
                If slip Then
                    l.Add(Cols("Item", "Description", "Unit", "Ordered", base.Completed))
                Else
                    l.Add(Cols("Item", "Description", "Location", "Unit", "Qty"))
                End If
                ' Apostrophes in TxnID are doubled so the filter stays a valid string literal;
                ' lines with status Fix are left off the page.
                For Each tl As QBData.TxnLineRow In qbd.TxnLine.Select("TxnID = '" & t.TxnID.Replace("'", "''") & "'")
                    If tl.Status = StatusType.Fix Then Continue For
                    If slip Then
                        l.Add(Cols(Field(tl, "Name"), Field(tl, "Description"), Field(tl, "Unit"), Field(tl, "LineQty"), Field(tl, "PrevQty")))
                    Else
                        l.Add(Cols(Field(tl, "Name"), Field(tl, "Description"), Field(tl, "Location"), Field(tl, "Unit"), Field(tl, "RemQty")))
                    End If
                Next
                If slip AndAlso Not t.IsNull("Msg") Then
                    l.Add(String.Empty)
                    l.Add(t.Msg)
                End If
                ' Pages are cut every LinesPerPage lines: a transaction of 130 lines gives pages
                ' of 60, 60 and 10, and a transaction never shares a page with another.
                For i As Integer = 0 To l.Count - 1 Step LinesPerPage
                    Pages.Add(l.GetRange(i, Math.Min(LinesPerPage, l.Count - i)))
                Next
            Next
        End Sub

        ''' <summary>
        ''' Used instead of the typed getters, which throw on DBNull; CStr turns any column into
        ''' text, so a Double prints in the current culture's format.
        ''' </summary>
        Private Shared Function Field(ByVal r As DataRow, ByVal column As String) As String
            If r.IsNull(column) Then Return String.Empty
            Return CStr(r(column))
        End Function

        Private Shared Sub AddBlock(ByVal l As List(Of String), ByVal heading As String, ByVal text As String)
            ' An empty address adds neither heading nor lines; otherwise each CRLF-separated line
            ' is indented two spaces, and a bare LF does not split.
            If text = String.Empty Then Exit Sub
            l.Add(heading)
            For Each s As String In text.Split(New String() {vbCrLf}, StringSplitOptions.None)
                l.Add("  " & s)
            Next
        End Sub

        Private Shared Function Cols(ByVal item As String, ByVal desc As String, ByVal c3 As String, ByVal c4 As String, ByVal c5 As String) As String
            ' Widths of 24, 30, 12 and 8 plus single spaces put the fifth column at character 78;
            ' the fifth value is neither padded nor cut.
            Return Fit(item, 24) & " " & Fit(desc, 30) & " " & Fit(c3, 12) & " " & Fit(c4, 8) & " " & c5
        End Function

        Private Shared Function Fit(ByVal s As String, ByVal width As Integer) As String
            ' Line breaks become spaces so a field cannot spill onto another line, and Fit("ABC",
            ' 5) gives "ABC  " while Fit("ABCDEFG", 5) gives "ABCDE".
            s = s.Replace(vbCr, " ").Replace(vbLf, " ")
            If s.Length > width Then Return s.Substring(0, width)
            Return s.PadRight(width)
        End Function

        Protected Overrides Sub OnBeginPrint(ByVal e As PrintEventArgs)
            m_page = 0
            MyBase.OnBeginPrint(e)
        End Sub

        Protected Overrides Sub OnPrintPage(ByVal e As PrintPageEventArgs)
            MyBase.OnPrintPage(e)
            DrawPage(e.Graphics, e.MarginBounds, m_page)
            m_page += 1
            ' Printing stops after the last page; with no pages, the first call draws nothing and
            ' ends the job.
            e.HasMorePages = m_page < Pages.Count
        End Sub

        ''' <summary>Draws page number page inside bounds.</summary>
        Public Sub DrawPage(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal page As Integer)
            Dim y As Single = bounds.Top
            ' A page number past the end draws nothing, so both OnPrintPage and the preview can
            ' call this without checking first.
            If page >= Pages.Count Then Exit Sub
            For Each s As String In Pages(page)
                g.DrawString(s, m_font, Brushes.Black, bounds.Left, y)
                y += m_font.GetHeight(g)
            Next
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then m_font.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>
    ''' Shows the pages of a print document, drawn by the document itself, with a button that
    ''' prints them. (The framework's own preview needs an installed printer under Mono.)
    ''' </summary>
    Public Class PrintPreviewWindow
        Inherits Form

        Public ReadOnly Document As TxnPrintDocument
        Public ReadOnly PageImages As New List(Of Bitmap)

        Public Sub New(ByVal doc As TxnPrintDocument)
            Document = doc
            Text = "Print Preview - " & doc.DocumentName
            ClientSize = New Size(900, 700)
            Dim tools As New ToolStrip
            tools.Items.Add("&Print", Nothing, AddressOf PrintClick)
            tools.Items.Add("&Close", Nothing, AddressOf Close_Click)
            Dim panel As New FlowLayoutPanel
            panel.Dock = DockStyle.Fill
            panel.AutoScroll = True
            panel.FlowDirection = FlowDirection.TopDown
            panel.WrapContents = False
            ' Each page is drawn once into its own bitmap by DrawPage, the same routine printing
            ' uses, so the preview matches the printout.
            For i As Integer = 0 To doc.Pages.Count - 1
                Dim bmp As New Bitmap(850, 1100)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.White)
                    doc.DrawPage(g, New Rectangle(60, 60, 730, 980), i)
                End Using
                ' The bitmaps are kept in PageImages so Dispose can free them, since the
                ' PictureBoxes only display them.
                PageImages.Add(bmp)
                Dim page As New PictureBox
                page.Image = bmp
                page.SizeMode = PictureBoxSizeMode.AutoSize
                page.BorderStyle = BorderStyle.FixedSingle
                panel.Controls.Add(page)
            Next
            ' The ToolStrip is added last so it docks to the top first, and the filled panel takes
            ' the remaining area.
            Controls.Add(panel)
            Controls.Add(tools)
        End Sub

        Private Sub Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Close()
        End Sub

        Private Sub PrintClick(ByVal sender As Object, ByVal e As EventArgs)
            Using dlg As New PrintDialog
                dlg.Document = Document
                Try
                    ' InvalidPrinterException, raised when no usable printer is set, is shown as a
                    ' message and the window stays open.
                    If dlg.ShowDialog(Me) = DialogResult.OK Then Document.Print()
                Catch ex As InvalidPrinterException
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation, Text)
                End Try
            End Using
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                ' Only the page bitmaps are freed here; Document is left to whoever created it.
                For Each b As Bitmap In PageImages
                    b.Dispose()
                Next
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
