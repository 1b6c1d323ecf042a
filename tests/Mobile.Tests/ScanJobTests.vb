Imports Mobile.Tests.MobileApp

''' <summary>
''' The handheld jobs that run on scans. Each barcode comes from the decoder stand-in (the file
''' that LANLETIX_SCANS names) when the trigger key is pressed on the screen shown now.
''' </summary>
Public Class ScanJobTests

    ''' <summary>Gives the decoder these barcodes and presses the trigger once for each.</summary>
    Private Shared Sub Scan(ByVal ParamArray barcodes() As String)
        ' Each trigger press consumes one line of this temporary file. With three barcodes the
        ' loop below presses three times, and any later press finds nothing to read.
        Dim file As String = Path.GetTempFileName()
        System.IO.File.WriteAllLines(file, barcodes)
        Environment.SetEnvironmentVariable("LANLETIX_SCANS", file)
        For i As Integer = 1 To barcodes.Length
            Trigger()
        Next
        ' Trigger pumps its key-down with DoEvents before it returns, so every barcode has already
        ' been handled when the file is removed here.
        System.IO.File.Delete(file)
    End Sub

    ''' <summary>
    ''' Presses the trigger key as Mono's X11 driver does: its key-down is queued for the control
    ''' that has the keyboard; when none has it, only the message loop's filters see it.
    ''' </summary>
    Private Shared Sub Trigger()
        ' XplatUI and Msg are internal to Mono's System.Windows.Forms, so they are found by name
        ' and reached through non-public static reflection.
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static
        Dim xplat As Type = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI")
        Dim msg As Type = GetType(Control).Assembly.GetType("System.Windows.Forms.Msg")
        ' GetFocus returns the handle of the window that holds the keyboard, boxed as an IntPtr.
        ' Zero means no control has focus.
        Dim focus As Object = xplat.GetMethod("GetFocus", flags).Invoke(Nothing, Nothing)
        Dim key As New IntPtr(ScannerBase.DeviceScanner.TriggerKey)
        ' With no focused window there is nothing to post to, so the key-down (&H100) goes
        ' straight to Application.FilterMessage. Only registered filters see it there, such as the
        ' scanner that Reset unregisters.
        If IntPtr.Zero.Equals(focus) Then
            Application.FilterMessage(Message.Create(IntPtr.Zero, &H100, key, IntPtr.Zero))
        Else
            ' This PostMessage overload is chosen by its exact parameter list (handle, Msg,
            ' wParam, lParam). The integer &H100 has to become the Msg enum before Invoke can pass
            ' it.
            xplat.GetMethod("PostMessage", flags, Nothing, {GetType(IntPtr), msg, GetType(IntPtr), GetType(IntPtr)}, Nothing).Invoke(Nothing, {focus, [Enum].ToObject(msg, &H100), key, IntPtr.Zero})
        End If
        ' A posted message waits in the queue until it is pumped. DoEvents delivers it and the
        ' handler it starts before the next press.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' This reads from whichever screen is Top at the time of the call, so a check made after a
    ''' screen change reads the new screen's control of that name.
    ''' </summary>
    Private Shared Function Text(ByVal name As String) As String
        Return CType(Member(Top, name), Control).Text
    End Function

    <Fact>
    Public Sub MainScreenPicksATransactionByItsScannedRefThenASiteByName()
        Run(Sub()
                Start()
                ' With no transaction listed, a scan selects nothing.
                Scan("1005")
                Assert.Equal("", Text("CmbTxn"))
                WriteTxn("Imports", "1001", 0, DT("A100", "111", 1, 0))
                WriteTxn("Imports", "1005", 0, DT("A100", "111", 1, 0))
                ' The asterisks are part of this ref, and the test expects a later scan of plain
                ' 1020 to select it.
                WriteTxn("Imports", "*1020*", 0, DT("A100", "111", 1, 0))
                ' Each SITES.txt line is a code, a tab, then a name. The test later scans the name
                ' "Back", not the code S2.
                System.IO.File.WriteAllText(Path.Combine(AppFile("Imports"), "SITES.txt"), "S1" & vbTab & "Front" & vbCrLf & "S2" & vbTab & "Back" & vbCrLf)
                Click("BtGet")
                Click("BtExit")
                ' The scan of 1005 above ran against an empty list, before any transaction was
                ' fetched.
                Assert.True(Base.Scanner.IsScanner)

                Scan("1005")
                Assert.Equal("1005", Text("CmbTxn"))
                Scan("1020")
                Assert.Equal("*1020*", Text("CmbTxn"))
                ' No file has ref 1007. The expected selection after this scan is 1005, and the
                ' customer label follows that selection.
                Scan("1007")
                Assert.Equal("1005", Text("CmbTxn"))
                Assert.Equal("Customer 1005", Text("LblCustomer"))

                ' A site name changes only the site box and leaves the transaction as it was.
                Scan("Back")
                Assert.Equal("Back", Text("CmbSites"))
                Assert.Equal("1005", Text("CmbTxn"))
            End Sub)
    End Sub

    <Fact>
    Public Sub ScanScreenCountsScannedItemsWithAScannedQuantityAndReportsAnUnknownOne()
        Run(Sub()
                Start()
                WriteTxn("Imports", "1001", 0, DT("A100", "111", 3, 0), DT("B200", "222", 1, 0))
                Click("BtGet")
                Click("BtExit")
                Click("BtScan")
                Assert.IsType(Of FrmScan)(Top)

                ' Traced from the final counts: Q2# makes 111 add 2 to A100 and 222 add 1 to B200.
                ' 999 matches no item, and its box gets the timer's default OK.
                Scan("Q2#", "111", "222", "999")
                Assert.Equal("Item Not Found", Text("Scan2"))
                ' The press after the box reads the next barcode; a press that reads nothing reaches no screen.
                Scan("111")
                Trigger()
                ' A single box across all of these presses shows that the empty press raised none.
                Assert.Single(Boxes)
                Assert.Contains("Item Not Found: 999 -> OK", Boxes(0))
                ' A100 got 2 and then 1, which meets its ordered 3, and B200 meets its 1, so the
                ' status reads Filled.
                Click("BtDone")
                Assert.Equal("Filled", CType(Member(Top, "LblStatus"), Control).Text)
                ' DataLines drops empty lines, so index 0 is the HD header and indexes 1 and 2 are
                ' the DT lines in file order.
                Assert.StartsWith(String.Join(vbTab, "DT", "A100", "111", "A100 item", "Shelf A100", "3", "3"), DataLines("T1001.txt")(1))
                Assert.StartsWith(String.Join(vbTab, "DT", "B200", "222", "B200 item", "Shelf B200", "1", "1"), DataLines("T1001.txt")(2))
            End Sub)
    End Sub

    <Fact>
    Public Sub AScanScreenOpenedAgainCountsInTheBinOfTheNextTransaction()
        Run(Sub()
                Start()
                WriteTxn("Imports", "3001", 0, DT("A100", "111", 1, 0))
                ' HAMMER has two lines, one at S1/B1 and one at S2/B9, so the site chosen decides
                ' which line takes the count.
                WriteTxn("Imports", "3005", 0, DT("HAMMER", "777777", 4, 0, "S1", "B1"), DT("HAMMER", "777777", 2, 0, "S2", "B9"), DT("NAILS", "888888", 10, 0))
                System.IO.File.WriteAllText(Path.Combine(AppFile("Imports"), "SITES.txt"), String.Join(vbCrLf, "S1" & vbTab & "Main", "S2" & vbTab & "Back", "B1" & vbTab & "S1" & vbTab & "Shelf 1", "B9" & vbTab & "S2" & vbTab & "Shelf 9", ""))
                Click("BtGet")
                Click("BtExit")
                Scan("3001")
                Click("BtScan")
                ' The queued Yes answers the box that Cancel raises, which leaves 3001 uncounted
                ' before 3005 is chosen.
                Answer("Yes")
                Click("BtCancel")

                ' Scanning the ref and then the site name picks 3005 and site S2, so HAMMER is
                ' counted on its S2 line in bin B9.
                Scan("3005", "Back")
                Click("BtScan")
                Scan("777777")
                Click("BtDone")
                ' The expected line has ordered 2, counted 1, and ends in bin B9.
                Assert.Contains(DataLines("T3005.txt"), Function(l) l.StartsWith(String.Join(vbTab, "DT", "HAMMER", "777777", "HAMMER item", "Shelf HAMMER", "2", "1")) AndAlso l.EndsWith(vbTab & "B9"))
            End Sub)
    End Sub

    <Fact>
    Public Sub KeypadScreenCountsAScannedItemWithAScannedQuantity()
        Run(Sub()
                Start()
                WriteTxn("Imports", "1001", 0, DT("A100", "111", 4, 0), DT("B200", "222", 1, 0))
                Click("BtGet")
                Click("BtExit")
                Click("MuSettings")
                ' The settings test shows that code 06 sets the keypad box, so once this is saved,
                ' Scan opens FrmScanKeys.
                Scan("06True")
                Click("BtSave")
                Click("BtClose")
                Click("BtScan")
                Assert.IsType(Of FrmScanKeys)(Top)

                ' Q3# makes 111 count 3 against A100's ordered 4. 000 is unknown, and its box text
                ' contains it.
                Scan("Q3#", "111", "000")
                Assert.Contains(Boxes, Function(b) b.Contains("000"))
                Click("BtDone")
                ' A count of 3 against an order of 4 gives Short.
                Assert.Equal("Short", CType(Member(Top, "LblStatus"), Control).Text)
                Assert.StartsWith(String.Join(vbTab, "DT", "A100", "111", "A100 item", "Shelf A100", "4", "3"), DataLines("T1001.txt")(1))
            End Sub)
    End Sub

    <Fact>
    Public Sub DetailTakesScannedSerialNumbersUpToTheCount()
        Run(Sub()
                Start()
                WriteTxn("Imports", "1001", 1, SerialDT("A100", "111", 2))
                Click("BtGet")
                Click("BtExit")
                Click("BtScan")
                ' The count of 2 is set before the detail screen opens. The test expects it to cap
                ' the serial numbers.
                Scan("Q2#", "111")
                Click("MuDetail")
                Assert.IsType(Of FrmDetail)(Top)

                ' SN3 would be a third serial number against a count of 2, so it is refused with a
                ' box.
                Scan("SN1", "SN2", "SN3")
                Assert.Contains("Scan: SN3 could not be added. -> OK", Boxes)
                Click("MuDone")
                Click("BtDone")
                Dim lines() As String = DataLines("T1001.txt")
                Assert.Equal("LI" & vbTab & "SN1" & vbTab & "1", lines(2))
                Assert.Equal("LI" & vbTab & "SN2" & vbTab & "1", lines(3))
                ' The header, one DT line, and one LI line with quantity 1 for each accepted
                ' serial make four lines.
                Assert.Equal(4, lines.Length)
            End Sub)
    End Sub

    <Fact>
    Public Sub SettingsTakeScannedConfigurationCodes()
        Run(Sub()
                Start()
                Click("MuSettings")
                Assert.IsType(Of FrmSettings)(Top)

                ' By the assertions below, 001 picks transfer type 1 and codes 01 to 03 fill host,
                ' user and password. 0421 sets port 21, which 04port leaves unchanged, and 05 and
                ' 06 tick the two boxes. Nothing checks 07ignored or 00.
                Scan("001", "01ftp.example.test", "02scanner", "03secret", "0421", "04port", "05True", "06True", "07ignored", "00")
                Assert.Equal(1, CType(Member(Top, "CmbTranType"), ComboBox).SelectedIndex)
                Assert.Equal("ftp.example.test", Text("TxtHost"))
                Assert.Equal("scanner", Text("TxtUr"))
                Assert.Equal("secret", Text("TxtPW"))
                ' NumericUpDown.Value is a Decimal, so the expected value is written as 21D.
                Assert.Equal(21D, CType(Member(Top, "NUDPort"), NumericUpDown).Value)
                Assert.True(CType(Member(Top, "ChPass"), CheckBox).Checked)
                Assert.True(CType(Member(Top, "ChScanKeys"), CheckBox).Checked)
            End Sub)
    End Sub

End Class
