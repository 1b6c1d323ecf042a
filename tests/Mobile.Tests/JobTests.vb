Imports Mobile.Tests.MobileApp

''' <summary>
''' Each job of the handheld program in local (ActiveSync) mode, through its forms as Base joins
''' them, on transaction files the tests write.
''' </summary>
Public Class JobTests

    ''' <summary>Starts clean and gets T1001: A100 (2 ordered) and B200 (1 ordered).</summary>
    Private Shared Sub StartWithT1001()
        ' Start resets the handheld program, and the transaction file for 1001 goes into Imports.
        ' Get opens the transfer screen, and Exit closes it, which moves the file into DATA as
        ' GetListsTheDroppedFilesAndMovesThemIntoData shows.
        Start()
        WriteTxn("Imports", "1001", 0, DT("A100", "111", 2, 0), DT("B200", "222", 1, 0))
        Click("BtGet")
        Click("BtExit")
    End Sub

    ''' <summary>On the scan screen: picks grid row i and adds qty to it (0 counts one).</summary>
    Private Shared Sub AddRow(ByVal i As Integer, ByVal qty As Integer)
        ' The current grid row is the line that BtAdd adds to.
        CType(Member(Top, "DGDetail"), DataGrid).CurrentRowIndex = i
        CType(Member(Top, "NumTxtQty"), NumericTextBox).Value = qty
        ' BtAdd adds the quantity box's value to the picked row's count. Counts carry over between
        ' scan sessions.
        Click("BtAdd")
    End Sub

    ''' <summary>On the main screen: picks the transaction from the list, as the user does.</summary>
    Private Shared Sub Pick(ByVal refn As String)
        Dim c As ComboBox = CType(Member(Top, "CmbTxn"), ComboBox)
        ' FindStringExact gives the index of the exact ref text. DoEvents lets the selection
        ' handlers run before the next step reads the screen.
        c.SelectedIndex = c.FindStringExact(refn)
        Application.DoEvents()
    End Sub

    Private Shared Function Status() As String
        ' The status label shows the picked transaction's state, such as Open, Short, Filled or
        ' Over.
        Return CType(Member(Top, "LblStatus"), Control).Text
    End Function

    <Fact>
    Public Sub MainShowsTheMainScreenUntilExitIsConfirmed()
        Run(Sub()
                Reset(True)
                Dim seen As String = Nothing
                ' Base.Main blocks in its message loop, so a Windows Forms timer, whose Tick runs
                ' on that same thread, drives the screens from inside it.
                Dim tm As New System.Windows.Forms.Timer With {.Interval = 100}
                AddHandler tm.Tick, Sub()
                                        ' Acts only once, when the main form is showing. If Main
                                        ' never shows it, seen stays Nothing.
                                        If TypeOf Top Is FrmMain AndAlso Top.Visible AndAlso seen Is Nothing Then
                                            seen = CType(Member(Top, "BtGet"), Control).Text
                                            ' Queues answers for the two exit prompts: No first,
                                            ' which keeps the program running, then Yes.
                                            Answer("No", "Yes")
                                            Click("BtExit", pump:=False)
                                            Click("BtExit", pump:=False)
                                            tm.Stop()
                                        End If
                                    End Sub
                ' The timer starts before Main, because Main does not return until the exit is
                ' confirmed.
                tm.Start()
                Base.Main()
                tm.Stop()
                Assert.True(seen IsNot Nothing, "Main ended at once: another copy of the program holds its mutex")
                Assert.Equal("Get Invoices", seen)
                ' After the confirmed exit, no form is on top.
                Assert.Null(Top)
                Assert.Equal({"Exiting: Are You Sure? -> No", "Exiting: Are You Sure? -> Yes"}, Boxes)
                ' Main has created each of these folders under the program's path.
                For Each d As String In New String() {"Imports", "Exports", "TEMP", "DATA"}
                    Assert.True(Directory.Exists(AppFile(d)), d)
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub GetListsTheDroppedFilesAndMovesThemIntoData()
        Run(Sub()
                Start()
                WriteTxn("Imports", "1001", 0, DT("A100", "111", 2, 0))
                ' Site and settings files ride along with the transaction file and are listed by
                ' display name.
                File.WriteAllText(Path.Combine(AppFile("Imports"), "SITES.txt"), "S1" & vbTab & "Front" & vbCrLf)
                File.WriteAllText(Path.Combine(AppFile("Imports"), "SETTINGS.txt"), "True" & vbTab & "*" & vbTab & "*" & vbCrLf)
                Click("BtGet")
                Assert.IsType(Of FrmIO)(Top)
                ' The list shows Settings, Site List and the transaction ref, one per line, in
                ' that order.
                Assert.Equal("Settings" & vbCrLf & "Site List" & vbCrLf & "1001", CType(Member(Top, "txtList"), Control).Text)
                ' A file whose header has no number for its mode is not listed.
                File.WriteAllText(Path.Combine(AppFile("Imports"), "T1009.txt"), String.Join(vbTab, "HD", "TX1009", "1009", "Customer 1009", "12/01/2026", "Open", "X", "Q*#") & vbCrLf)
                ' Exit moves the files out of Imports into DATA and refreshes the main screen.
                Click("BtExit")
                Assert.IsType(Of FrmMain)(Top)
                ' Imports ends up empty, T1009 included.
                Assert.Empty(Directory.GetFiles(AppFile("Imports")))
                Assert.True(File.Exists(Path.Combine(AppFile("DATA"), "T1001.txt")))
                Assert.True(File.Exists(Path.Combine(AppFile("DATA"), "SITES.txt")))
                Assert.Equal("1001", CType(Member(Top, "CmbTxn"), ComboBox).Text)
                Assert.Equal("Customer 1001", CType(Member(Top, "LblCustomer"), Control).Text)
                ' The list holds only 1001, so T1009 was not taken as a transaction even though it
                ' left Imports.
                Assert.Equal(1, CType(Member(Top, "CmbTxn"), ComboBox).Items.Count)
                ' The site panel is visible with these files loaded.
                Assert.True(CType(Member(Top, "PanSite"), Control).Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub CountOnTheScanScreenThenDoneSavesShortFilledOrOver()
        Run(Sub()
                StartWithT1001()
                Click("BtScan")
                Assert.IsType(Of FrmScan)(Top)
                ' One of A100's 2 is counted and B200 is untouched, so Done saves Short.
                AddRow(0, 1)
                Click("BtDone")
                Assert.IsType(Of FrmMain)(Top)
                Assert.Equal("Short", Status())
                ' The header line's status column now reads Short.
                Assert.Equal(String.Join(vbTab, "HD", "TX1001", "1001", "Customer 1001", "12/01/2026", "Short", "0", "Q*#"), DataLines("T1001.txt")(0))
                ' A100's detail line carries 2 ordered and 1 counted.
                Assert.StartsWith(String.Join(vbTab, "DT", "A100", "111", "A100 item", "Shelf A100", "2", "1"), DataLines("T1001.txt")(1))

                Click("BtScan")
                ' A100 gets its second unit, and B200 gets one because a quantity of 0 counts one.
                ' Every line is then met, so the status is Filled.
                AddRow(0, 1)
                AddRow(1, 0)
                Click("BtDone")
                Assert.Equal("Filled", Status())

                Click("BtScan")
                ' B200 rises from 1 to 3 against 1 ordered. Done warns and then saves Over.
                AddRow(1, 2)
                Click("BtDone")
                Assert.Equal("Over", Status())
                Assert.Contains("Scan: Qty is Over -> OK", Boxes)
                Assert.StartsWith(String.Join(vbTab, "DT", "B200", "222", "B200 item", "Shelf B200", "1", "3"), DataLines("T1001.txt")(2))
            End Sub)
    End Sub

    <Fact>
    Public Sub CancelAsksFirstAndKeepsTheFile()
        Run(Sub()
                StartWithT1001()
                Click("BtScan")
                AddRow(0, 2)
                ' The first Cancel is refused, so the scan screen stays.
                Answer("No")
                Click("BtCancel")
                Assert.IsType(Of FrmScan)(Top)
                Answer("Yes")
                Click("BtCancel")
                Assert.IsType(Of FrmMain)(Top)
                ' Exactly two prompts were shown, one per Cancel.
                Assert.Equal(2, Boxes.Count)
                ' The count of 2 is dropped: the status stays Open and no state.sav is left
                ' behind.
                Assert.Equal("Open", Status())
                Assert.False(File.Exists(AppFile("state.sav")))
            End Sub)
    End Sub

    <Fact>
    Public Sub KeypadScreenCountsKeyedQuantitiesAndClearsALine()
        Run(Sub()
                StartWithT1001()
                ' With keypad mode saved, Scan opens the keypad screen instead of the grid.
                SaveScanKeys(True)
                Click("BtScan")
                Assert.IsType(Of FrmScanKeys)(Top)
                ' Key 2 and Add count 2, Clear wipes that line, and then 1 and Add leave A100 at 1
                ' of 2, which is Short.
                Click("Bt2")
                Click("BtAdd")
                Click("BtClear")
                Click("Bt1")
                Click("BtAdd")
                Click("BtDone")
                Assert.IsType(Of FrmMain)(Top)
                Assert.Equal("Short", Status())
                Assert.StartsWith(String.Join(vbTab, "DT", "A100", "111", "A100 item", "Shelf A100", "2", "1"), DataLines("T1001.txt")(1))
            End Sub)
    End Sub

    <Fact>
    Public Sub DetailKeepsTheSerialNumbersOfAnItem()
        Run(Sub()
                Start()
                WriteTxn("Imports", "1001", 1, SerialDT("A100", "111", 2))
                Click("BtGet")
                Click("BtExit")
                Click("BtScan")
                ' Detail is disabled until the item is counted, and so is its key.
                Invoke("FrmScan_HotKeyPressed", 3)
                ' The hot key for Detail did nothing, so the scan screen is still on top.
                Assert.IsType(Of FrmScan)(Top)
                AddRow(0, 2)
                Click("MuDetail")
                Assert.IsType(Of FrmDetail)(Top)
                ' The detail screen is titled for serial numbers.
                Assert.Equal("Serial Numbers", Top.Text)
                CType(Member(Top, "TxtValue"), TextBox).Text = "SN1"
                Click("MuAdd")
                CType(Member(Top, "TxtValue"), TextBox).Text = "SN2"
                Click("MuAdd")
                CType(Member(Top, "TxtValue"), TextBox).Text = "SN3"
                ' With two serials entered for 2 counted, Add is turned off, so SN3 is never
                ' stored.
                Assert.False(CType(Member(Top, "MuAdd"), MenuItem).Enabled)
                Click("MuDone")
                Assert.IsType(Of FrmScan)(Top)
                Click("BtDone")
                ' After the header and A100's DT line comes one LI line per serial, each with
                ' quantity 1.
                Dim lines() As String = DataLines("T1001.txt")
                Assert.Equal("LI" & vbTab & "SN1" & vbTab & "1", lines(2))
                Assert.Equal("LI" & vbTab & "SN2" & vbTab & "1", lines(3))
            End Sub)
    End Sub

    <Fact>
    Public Sub SendCopiesIntoExportsWithLStatAndDoneRemovesWhatTheDesktopTook()
        Run(Sub()
                StartWithT1001()
                ' A second transaction, 1002, lets Send offer one file the desktop takes and one
                ' it leaves.
                WriteTxn("Imports", "1002", 0, DT("C300", "333", 1, 0))
                Click("BtGet")
                Click("BtExit")
                Click("BtSend")
                Assert.IsType(Of FrmIO)(Top)
                Assert.Equal("Send Invoices", Top.Text)
                ' Send copies T1001 into Exports together with LStat.txt, which lists each
                ' transaction id with its status and ends with a ##STOP## line.
                Assert.True(File.Exists(Path.Combine(AppFile("Exports"), "T1001.txt")))
                Dim lstat As String = File.ReadAllText(Path.Combine(AppFile("Exports"), "LStat.txt"))
                Assert.Contains("TX1001" & vbTab & "Open" & vbTab, lstat)
                Assert.EndsWith("##STOP##" & Environment.NewLine, lstat)
                ' The desktop takes T1001 only.
                File.Delete(Path.Combine(AppFile("Exports"), "T1001.txt"))
                ' Exit empties Exports and deletes from DATA only the file that was taken out of
                ' Exports. T1002 stays in DATA.
                Click("BtExit")
                Assert.IsType(Of FrmMain)(Top)
                Assert.Empty(Directory.GetFiles(AppFile("Exports")))
                Assert.False(File.Exists(Path.Combine(AppFile("DATA"), "T1001.txt")))
                Assert.True(File.Exists(Path.Combine(AppFile("DATA"), "T1002.txt")))
            End Sub)
    End Sub

    <Fact>
    Public Sub RestorePutsADataFileBackIntoExports()
        Run(Sub()
                StartWithT1001()
                Click("BtSend")
                ' Deleting T1001 from Exports plays the part of the desktop taking it.
                File.Delete(Path.Combine(AppFile("Exports"), "T1001.txt"))
                Click("MuReload")
                Assert.IsType(Of FrmRestore)(Top)
                Assert.Equal("T1001.txt", CType(Member(Top, "LBFiles"), ListBox).Items(0))
                ' Restore copies the chosen file back into Exports.
                Click("MuRestore")
                Assert.True(File.Exists(Path.Combine(AppFile("Exports"), "T1001.txt")))
                Click("MuClose")
                Assert.IsType(Of FrmIO)(Top)
                ' Back on the send screen, the list shows the restored 1001.
                Assert.Equal("1001", CType(Member(Top, "txtList"), Control).Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub ViewListShowsEachTransactionWithItsStatus()
        Run(Sub()
                StartWithT1001()
                Click("MuView")
                Assert.IsType(Of FrmExChoose)(Top)
                Dim lv As ListView = CType(Member(Top, "LV"), ListView)
                ' Viewing needs no choosing, so the list has no checkboxes. Each item shows the
                ' ref, with the status in its second column.
                Assert.False(lv.CheckBoxes)
                Assert.Equal("1001", lv.Items(0).Text)
                Assert.Equal("Open", lv.Items(0).SubItems(1).Text)
                Click("BtBack")
                Assert.IsType(Of FrmMain)(Top)
            End Sub)
    End Sub

    <Fact>
    Public Sub SendListChoosesByStatusWhenFilesTravelByFtp()
        Run(Sub()
                StartWithT1001()
                WriteTxn("Imports", "1002", 0, DT("C300", "333", 1, 0))
                Click("BtGet")
                Click("BtExit")
                Pick("1001")
                Click("BtScan")
                AddRow(0, 2)
                AddRow(1, 1)
                Click("BtDone")
                Click("MuSettings")
                ' With transfer type index 1 saved, Send opens a checklist instead of sending
                ' everything.
                CType(Member(Top, "CmbTranType"), ComboBox).SelectedIndex = 1
                Click("BtSave")
                Click("BtClose")
                Click("BtSend")
                Assert.IsType(Of FrmExChoose)(Top)
                Assert.True(CType(Member(Top, "LV"), ListView).CheckBoxes)
                ' Selects the Filled transactions. 1001 is Filled, with 2 and 1 counted against 2
                ' and 1 ordered, while 1002 is still Open.
                Click("MuSelectFilled")
                Click("BtSend")
                Assert.IsType(Of FrmIO)(Top)
                ' Only T1001 is exported, and T1002 stays in DATA.
                Assert.Equal({"T1001.txt"}, Directory.GetFiles(AppFile("Exports")).Select(Function(f) Path.GetFileName(f)).ToArray())
                Assert.True(File.Exists(Path.Combine(AppFile("DATA"), "T1002.txt")))
            End Sub)
    End Sub

    <Fact>
    Public Sub SettingsSavesTheTransferTypeAndClearsTheDebugLog()
        Run(Sub()
                Start()
                File.WriteAllText(AppFile("DebugLog.txt"), "x")
                Click("MuSettings")
                Assert.IsType(Of FrmSettings)(Top)
                ' Transfer type 2 and host localhost are saved. The restart without cleaning below
                ' must read both back.
                CType(Member(Top, "CmbTranType"), ComboBox).SelectedIndex = 2
                CType(Member(Top, "TxtHost"), TextBox).Text = "localhost"
                Click("BtSave")
                ' Clearing the log deletes DebugLog.txt.
                Click("BtClearLog")
                Assert.False(File.Exists(AppFile("DebugLog.txt")))
                Click("BtClose")
                Assert.IsType(Of FrmMain)(Top)
                Start(clean:=False)
                Assert.Equal(2, Base.TranType)
                Assert.Equal("localhost", Base.FTPHost)
            End Sub)
    End Sub

    <Fact>
    Public Sub AfterAKillTheMainScreenOffersToRecoverTheCount()
        Run(Sub()
                StartWithT1001()
                Click("BtScan")
                AddRow(0, 2)
                AddRow(1, 1)
                ' Clear wipes the picked B200 line, leaving A100 at 2 and B200 at 0. state.sav
                ' holds that unsaved count while the scan screen is open.
                Click("BtClear")
                Assert.True(File.Exists(AppFile("state.sav")))
                ' Yes answers the recovery prompt that the restart raises.
                Answer("Yes")
                ' Restarting without cleaning plays a kill: the program finds state.sav and
                ' reopens the scan screen.
                Start(clean:=False)
                Assert.StartsWith("Unsaved work detected", Boxes(0))
                Assert.IsType(Of FrmScan)(Top)
                ' A Done that cannot write the file fails and keeps the count to recover.
                Dim txn As String = Path.Combine(AppFile("DATA"), "T1001.txt")
                Dim saved As String = File.ReadAllText(txn)
                File.Delete(txn)
                ' A folder in the file's place makes writing the file fail.
                Directory.CreateDirectory(txn)
                Assert.ThrowsAny(Of Exception)(Sub() Click("BtDone"))
                ' The failed Done keeps state.sav, so the count can still be recovered.
                Assert.True(File.Exists(AppFile("state.sav")))
                Directory.Delete(txn)
                File.WriteAllText(txn, saved)
                ' With the file back, Done saves the recovered counts, A100 2 and B200 0, and
                ' removes state.sav.
                Click("BtDone")
                Assert.Equal("Short", Status())
                Assert.StartsWith(String.Join(vbTab, "DT", "A100", "111", "A100 item", "Shelf A100", "2", "2"), DataLines("T1001.txt")(1))
                Assert.StartsWith(String.Join(vbTab, "DT", "B200", "222", "B200 item", "Shelf B200", "1", "0"), DataLines("T1001.txt")(2))
                Assert.False(File.Exists(AppFile("state.sav")))
            End Sub)
    End Sub

End Class
