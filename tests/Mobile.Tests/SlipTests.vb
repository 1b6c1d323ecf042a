Imports Mobile.Tests.MobileApp

''' <summary>
''' The slips mended in the handheld program, each through the job it stopped.
''' </summary>
Public Class SlipTests

    ''' <summary>
    ''' Every slip test uses ref 2001. Get followed by Exit leaves the main screen as Top for the
    ''' next step.
    ''' </summary>
    Private Shared Sub GetTxn(ByVal mode As Integer, ByVal ParamArray lines() As String)
        WriteTxn("Imports", "2001", mode, lines)
        Click("BtGet")
        Click("BtExit")
    End Sub

    ''' <summary>
    ''' The value is set straight into the box that MuAdd and MuRemove read.
    ''' </summary>
    Private Shared Sub SetValue(ByVal value As String)
        CType(Member(Top, "TxtValue"), TextBox).Text = value
    End Sub

    ''' <summary>On the detail screen: adds SN1 and SN2, then removes SN2.</summary>
    Private Shared Sub AddTwoSerialNumbersThenRemoveTheSecond()
        SetValue("SN1")
        Click("MuAdd")
        SetValue("SN2")
        Click("MuAdd")
        SetValue("SN2")
        ' Only SN1 is left afterwards, so the item's count drops from 2 to 1.
        Click("MuRemove")
    End Sub

    <Fact>
    Public Sub AnItemThatAsksForDetailReturnsToTheKeypadScreen()
        Run(Sub()
                Start()
                ' This combines mode 5, a serial item, and the keypad screen. Add there must open
                ' Detail, and Done must lead back to FrmScanKeys.
                GetTxn(5, SerialDT("A100", "111", 2))
                SaveScanKeys(True)
                Click("BtScan")
                Click("BtAdd")
                Assert.IsType(Of FrmDetail)(Top)
                SetValue("SN1")
                Click("MuAdd")
                Click("MuDone")
                Assert.IsType(Of FrmScanKeys)(Top)
            End Sub)
    End Sub

    <Fact>
    Public Sub ACountInABinOfASiteWithoutAnUnassignedBinIsKept()
        Run(Sub()
                Start()
                ' Site S1 has bins B1 and B2 and no line for an unassigned bin. The DT line names
                ' B1, so B2 has no line of its own.
                File.WriteAllText(Path.Combine(AppFile("Imports"), "SITES.txt"),
                                  "S1" & vbTab & "Front" & vbCrLf & "B1" & vbTab & "S1" & vbTab & "Shelf 1" & vbCrLf & "B2" & vbTab & "S1" & vbTab & "Shelf 2" & vbCrLf)
                GetTxn(0, DT("A100", "111", 2, 0, "S1", "B1"))
                ' Choosing index 0 must set Base.CurrentSite to S1, as the next line checks.
                CType(Member(Top, "CmbSites"), ComboBox).SelectedIndex = 0
                Assert.Equal("S1", Base.CurrentSite)
                Click("BtScan")
                ' The filter is switched off only when it is on, so index 1 of the bin list is B2,
                ' as the assert after it checks.
                If CType(Member(Top, "MuBinFilter"), MenuItem).Checked Then Click("MuBinFilter")
                CType(Member(Top, "CmbBin"), ComboBox).SelectedIndex = 1
                Assert.Equal("B2", Base.CurrentBin)
                Click("BtAdd")
                Click("BtDone")
                Assert.IsType(Of FrmMain)(Top)
                ' The count in B2 is expected as a line of its own, with ordered 0 and counted 1.
                Assert.Contains(DataLines("T2001.txt"), Function(l) l.StartsWith(String.Join(vbTab, "DT", "A100", "111", "A100 item", "Shelf A100", "0", "1")) AndAlso l.EndsWith(vbTab & "B2"))
            End Sub)
    End Sub

    <Fact>
    Public Sub ASerialNumberRemovedInABinGivesBackWhatTheSiteTotalLent()
        Run(Sub()
                Start()
                File.WriteAllText(Path.Combine(AppFile("Imports"), "SITES.txt"), "S1" & vbTab & "Front" & vbCrLf & "B1" & vbTab & "S1" & vbTab & "Shelf 1" & vbCrLf)
                ' Two lines for one item: bin B1 ordered 1, and site S1 ordered 3 with no bin.
                GetTxn(5, SerialDT("A100", "111", 1, "S1", "B1"), SerialDT("A100", "111", 3, "S1"))
                CType(Member(Top, "CmbSites"), ComboBox).SelectedIndex = 0
                Click("BtScan")
                Assert.Equal("B1", Base.CurrentBin)
                Click("BtAdd")
                ' One serial number remains in B1, which meets that bin's order of 1.
                AddTwoSerialNumbersThenRemoveTheSecond()
                Click("MuDone")
                Click("BtDone")
                Dim lines() As String = DataLines("T2001.txt")
                Assert.Contains(lines, Function(l) l.StartsWith(String.Join(vbTab, "DT", "A100", "111", "A100 item", "Shelf A100", "1", "1")) AndAlso l.EndsWith(vbTab & "B1"))
                ' The site line keeps counted 0 and ends with site S1, "1", ordered 3 and an empty
                ' bin field.
                Assert.Contains(lines, Function(l) l.StartsWith(String.Join(vbTab, "DT", "A100", "111", "A100 item", "Shelf A100", "3", "0")) AndAlso l.EndsWith(vbTab & "S1" & vbTab & "1" & vbTab & "3" & vbTab))
            End Sub)
    End Sub

    <Fact>
    Public Sub RecoveryAfterASerialNumberWasRemovedKeepsTheLowerCount()
        Run(Sub()
                Start()
                GetTxn(5, SerialDT("A100", "111", 3))
                Click("BtScan")
                Click("BtAdd")
                Assert.IsType(Of FrmDetail)(Top)
                AddTwoSerialNumbersThenRemoveTheSecond()
                ' Reset empties the answer queue. This Yes can therefore only answer a box raised
                ' before that, while the last start's forms are hidden and disposed.
                Answer("Yes")
                ' Without a clean start, state.sav and the data folder stay, and the restart is
                ' expected to come back on the scan screen.
                Start(clean:=False)
                Assert.IsType(Of FrmScan)(Top)
                Click("BtDone")
                Dim lines() As String = DataLines("T2001.txt")
                Assert.StartsWith(String.Join(vbTab, "DT", "A100", "111", "A100 item", "Shelf A100", "3", "1"), lines(1))
                Assert.Equal("LI" & vbTab & "SN1" & vbTab & "1", lines(2))
                ' Three lines are expected: the header, the DT line counted 1, and the one LI line
                ' for SN1.
                Assert.Equal(3, lines.Length)
            End Sub)
    End Sub

    <Fact>
    Public Sub AKeypadCountIsRecoveredAfterAKill()
        Run(Sub()
                Start()
                GetTxn(0, DT("A100", "111", 2, 0), DT("B200", "222", 1, 0))
                SaveScanKeys(True)
                Click("BtScan")
                Click("Bt2")
                ' On the keypad screen, Bt2 and then Add count 2 of A100.
                Click("BtAdd")
                Answer("Yes")
                Start(clean:=False)
                Assert.IsType(Of FrmScanKeys)(Top)
                Click("BtDone")
                Assert.StartsWith(String.Join(vbTab, "DT", "A100", "111", "A100 item", "Shelf A100", "2", "2"), DataLines("T2001.txt")(1))
                ' Done removes state.sav, so the third start has nothing to recover. Reset has
                ' emptied Boxes, so an empty list means that start showed no box.
                Assert.False(File.Exists(AppFile("state.sav")))
                Start(clean:=False)
                Assert.Empty(Boxes)
            End Sub)
    End Sub

    <Fact>
    Public Sub SendAfterASendLeftWithoutDoneStillWritesLStat()
        Run(Sub()
                Start()
                GetTxn(0, DT("A100", "111", 2, 0))
                Click("BtSend")
                ' Form's own Close is looked up and invoked, which leaves the send screen without
                ' Done.
                GetType(Form).GetMethod("Close").Invoke(Top, Nothing)
                Application.DoEvents()
                Assert.IsType(Of FrmMain)(Top)
                ' LStat.txt is deleted so that the assert below passes only if the second send
                ' writes it again.
                File.Delete(Path.Combine(AppFile("Exports"), "LStat.txt"))
                Click("BtSend")
                Assert.True(File.Exists(Path.Combine(AppFile("Exports"), "LStat.txt")))
            End Sub)
    End Sub

    <Fact>
    Public Sub ScanOpensTheTransactionShownAfterGet()
        Run(Sub()
                Start()
                ' 2002 is written before 2001. The label and the row that Scan opens must both
                ' follow the 2001 shown after Get.
                WriteTxn("Imports", "2002", 0, DT("B200", "222", 1, 0))
                GetTxn(0, DT("A100", "111", 2, 0))
                Assert.Equal("Customer 2001", CType(Member(Top, "LblCustomer"), Control).Text)
                Click("BtScan")
                Assert.IsType(Of FrmScan)(Top)
                Assert.Equal("2001", ScanData.CurRow.REFN)
            End Sub)
    End Sub

    ''' <summary>Asserts that each named control of the screen shown now lies inside its window.</summary>
    Private Shared Sub AssertInside(ByVal ParamArray names() As String)
        For Each name As String In names
            Dim c As Control = CType(Member(Top, name), Control)
            ' Both rectangles are in screen coordinates, so a control nested in panels is measured
            ' against the window's client area. A control that reaches past its window fails, with
            ' its name as the message.
            Assert.True(Top.RectangleToScreen(Top.ClientRectangle).Contains(c.RectangleToScreen(c.ClientRectangle)), name)
        Next
    End Sub

    <Fact>
    Public Sub TheBottomButtonsOfEachScreenAreInsideItsWindow()
        Run(Sub()
                Start()
                ' Mode 1 with a serial item gives the detail screen something to hold.
                GetTxn(1, SerialDT("A100", "111", 2))
                Click("BtScan")
                AssertInside("BtCancel", "BtDone")
                Click("BtAdd")
                Click("MuDetail")
                AssertInside("TxtValue")
                Click("MuDone")
                Click("BtDone")
                Click("MuView")
                AssertInside("BtBack")
                Click("BtBack")
                Click("MuSettings")
                AssertInside("BtSave", "BtClose")
                ' With the keypad box ticked, the last Scan opens the keypad screen, and the same
                ' two buttons are checked there.
                CType(Member(Top, "ChScanKeys"), CheckBox).Checked = True
                Click("BtSave")
                Click("BtClose")
                Click("BtScan")
                AssertInside("BtCancel", "BtDone")
            End Sub)
    End Sub

    <Fact>
    Public Sub TheScanAndKeypadGridsShowTheirStyledColumns()
        Run(Sub()
                Start()
                GetTxn(0, DT("A100", "111", 2, 0))
                ' The pass with False checks the scan screen, and the pass with True checks the
                ' keypad screen.
                For Each keys As Boolean In New Boolean() {False, True}
                    SaveScanKeys(keys)
                    Click("BtScan")
                    Dim g As DataGrid = CType(Member(Top, "DGDetail"), DataGrid)
                    ' The first row shows the product and then the ordered 2.
                    Assert.Equal({"A100", "2"}, {g(0, 0).ToString(), g(0, 1).ToString()})
                    ' MuDesc makes the first cell show the description. MuProd is clicked before
                    ' Done so that both passes start from the same column choice.
                    Click("MuDesc")
                    Assert.Equal("A100 item", g(0, 0))
                    Click("MuProd")
                    Click("BtDone")
                Next
            End Sub)
    End Sub

End Class
