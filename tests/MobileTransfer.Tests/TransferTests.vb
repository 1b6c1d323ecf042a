Imports MobileTransfer.Tests.MobileApp

''' <summary>
''' The handheld program's FTP and S3 transfers, its settings screen's FTP and S3 tests and its
''' Office ID screen, through its forms as Base joins them, against a local FTP server and a
''' folder S3 store that the tests make.
''' </summary>
Public Class TransferTests

    ''' <summary>Starts clean, saves the settings (key, value, ...), writes what prepare writes, then starts again on them.</summary>
    Private Shared Sub StartWith(ByVal prepare As Action, ByVal ParamArray settings() As String)
        Start()
        ' The loop steps by two, pairing each key with the value after it; with six strings i runs
        ' 0, 2 and 4, with five the last key has no partner and is skipped, and with none the
        ' bound is -2 so nothing is saved.
        For i As Integer = 0 To settings.Length - 2 Step 2
            Base.SaveSetting(settings(i), settings(i + 1))
        Next
        ' prepare runs after the first start, so it can read Base.Scanner, and before the second,
        ' so what it writes is already there when the program starts again.
        If prepare IsNot Nothing Then prepare()
        Start(False)
    End Sub

    Private Shared Sub StartFtp(ByVal srv As FtpServer, Optional ByVal prepare As Action = Nothing, Optional ByVal pass As String = FtpServer.Pass)
        ' Port comes from the server the test made, and only the password can be overridden, so a
        ' test can give a wrong password with everything else matching.
        StartWith(prepare, "TType", "1", "HostURL", "127.0.0.1", "FTPPort", CStr(srv.Port), "FTPUser", FtpServer.User, "FTPPass", pass, "FTPIsP", "True")
    End Sub

    Private Shared Sub StartS3(Optional ByVal prepare As Action = Nothing, Optional ByVal pass As String = S3Store.Pass)
        ' Only the account and password are saved, under the same FTPUser and FTPPass keys the FTP
        ' settings use; no host or port is given.
        StartWith(prepare, "TType", "2", "FTPUser", S3Store.User, "FTPPass", pass)
    End Sub

    Private Shared Function Text(ByVal name As String) As String
        ' Looks the named member up on the topmost form and reads it as a Control, so it works for
        ' labels, text boxes and combo boxes alike.
        Return CType(Member(Top, name), Control).Text
    End Function

    ''' <summary>A transaction file's header line as the desktop writes it.</summary>
    Private Shared Function HD(ByVal refn As String, Optional ByVal status As String = "Open") As String
        ' HD("1001") gives eight tab-separated fields: "HD", "TX1001", "1001", "Customer 1001",
        ' the date, "Open", "0" and the last marker; tests pass "Filled" as status to match a sent
        ' file.
        Return String.Join(vbTab, "HD", "TX" & refn, refn, "Customer " & refn, "12/01/2026", status, "0", "Q*#")
    End Function

    ''' <summary>Counts the first item of the one transaction in full on the scan screen, then Done.</summary>
    Private Shared Sub CountInFull(ByVal qty As Integer)
        Click("BtScan")
        Assert.IsType(Of FrmScan)(Top)
        ' Row 0 is selected before the quantity is set, so the count goes to the first detail
        ' line.
        CType(Member(Top, "DGDetail"), DataGrid).CurrentRowIndex = 0
        CType(Member(Top, "NumTxtQty"), NumericTextBox).Value = qty
        Click("BtAdd")
        Click("BtDone")
        Assert.IsType(Of FrmMain)(Top)
    End Sub

    ''' <summary>Send: the list screen, every counted (Filled) transaction ticked, then Done.</summary>
    Private Shared Sub SendFilled()
        ' BtSend is clicked twice: the first on the main screen opens the chooser, the second on
        ' the chooser, after MuSelectFilled ticks the Filled ones, starts the transfer shown on
        ' FrmIO.
        Click("BtSend")
        Assert.IsType(Of FrmExChoose)(Top)
        Click("MuSelectFilled")
        Click("BtSend")
        Assert.IsType(Of FrmIO)(Top)
        Click("BtExit")
        Assert.IsType(Of FrmMain)(Top)
    End Sub

    <Fact>
    Public Sub FtpGetDownloadsTheDeviceFilesRemovesThemOnTheServerAndImportsThem()
        Using srv As New FtpServer
            Run(Sub()
                    ' sn is filled inside prepare and read after the run, because the serial
                    ' number is taken once the program has started.
                    Dim sn As String = Nothing
                    StartFtp(srv, Sub()
                                      sn = Base.Scanner.SerialNumber
                                      Directory.CreateDirectory(srv.Item(sn & "/IC/DATA"))
                                      ' The server keeps its text files with its own line ends.
                                      File.WriteAllText(srv.Item(sn & "/IC/DATA/T1001.txt"), HD("1001") & vbLf & DT("A100", "111", 2, 0) & vbLf)
                                  End Sub)
                    Click("BtGet")
                    Assert.IsType(Of FrmIO)(Top)
                    Click("BtExit")
                    Assert.IsType(Of FrmMain)(Top)
                    ' No message box may be shown by a Get that succeeds.
                    Assert.Empty(Boxes)
                    Assert.Equal(New String() {HD("1001"), DT("A100", "111", 2, 0)}, DataLines("T1001.txt"))
                    ' The server's DATA folder is emptied once its files are taken.
                    Assert.Empty(Directory.GetFiles(srv.Item(sn & "/IC/DATA")))
                    ' A Get also leaves the program's version on the server in Version.txt.
                    Assert.Equal(Base.This.Version, File.ReadAllText(srv.Item(sn & "/IC/Version.txt")))
                    ' The imported transaction becomes the current one on the main screen.
                    Assert.Equal("1001", Text("CmbTxn"))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub FtpSendPutsTheCountedTransactionInTheDeviceFolder()
        Using srv As New FtpServer
            Run(Sub()
                    ' The transaction is written locally between the two starts, so it is loaded
                    ' when the program starts again.
                    StartFtp(srv, Sub() WriteTxn("DATA", "1002", 0, DT("A100", "111", 2, 0)))
                    Dim sn As String = Base.Scanner.SerialNumber
                    CountInFull(2)
                    SendFilled()
                    Assert.Empty(Boxes)
                    ' Split on vbLf with empty entries removed, so a trailing line end leaves no
                    ' empty last element.
                    Dim sent() As String = File.ReadAllText(srv.Item(sn & "/IC/T1002.txt")).Split(New String() {vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    Assert.Equal(HD("1002", "Filled"), sent(0))
                    ' Only the start of the detail line is checked, up to the two quantity fields.
                    Assert.StartsWith(String.Join(vbTab, "DT", "A100", "111", "A100 item", "Shelf A100", "2", "2"), sent(1))
                    ' After a successful send nothing stays in Exports and the local DATA copy is
                    ' gone.
                    Assert.Empty(Directory.GetFiles(AppFile("Exports")))
                    Assert.False(File.Exists(Path.Combine(AppFile("DATA"), "T1002.txt")))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub SettingsFtpTestReportsAFailedOpenThenConnectsAndWritesTheVersionFile()
        Using srv As New FtpServer
            Run(Sub()
                    StartFtp(srv, pass:="wrong")
                    Click("MuSettings")
                    Click("BtTest")
                    Assert.Equal("Ftp Open Failed", Text("LblStatus"))
                    ' The failed open shows exactly one message box besides the status text.
                    Assert.Single(Boxes)
                    ' The password is typed on the settings screen, and the second test uses that
                    ' typed value instead of the saved wrong one.
                    CType(Member(Top, "TxtPW"), Control).Text = FtpServer.Pass
                    Click("BtTest")
                    Assert.Equal("Ftp Connected Sucessfully", Text("LblStatus"))
                    Assert.Equal(Base.This.Version, File.ReadAllText(srv.Item(Base.Scanner.SerialNumber & "/IC/Version.txt")))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub S3GetDownloadsThePendingFilesAndOtherwiseWritesTheVersion()
        Using store As New S3Store
            Run(Sub()
                    Dim dev As String = Nothing
                    StartS3(Sub()
                                dev = S3Store.User & "/" & Base.Scanner.SerialNumber
                                ' Here the pending file has CRLF line ends; the imported lines
                                ' still come out the same.
                                store.Put(dev & "/pending/T1003.txt", HD("1003") & vbCrLf & DT("A100", "111", 1, 0) & vbCrLf)
                            End Sub)
                    Click("BtGet")
                    Click("BtExit")
                    Assert.IsType(Of FrmMain)(Top)
                    Assert.Empty(Boxes)
                    Assert.Equal(New String() {HD("1003"), DT("A100", "111", 1, 0)}, DataLines("T1003.txt"))
                    Assert.False(File.Exists(store.Item(dev & "/pending/T1003.txt")))
                    ' version.txt is not written on a Get that found pending files.
                    Assert.False(File.Exists(store.Item(dev & "/version.txt")))
                    ' The sign-in is kept, so the next Get needs no password.
                    Assert.NotEqual("", Base.GetSetting("S3Cred", ""))
                    ' With the sign-in kept in S3Cred, a changed password does not stop the next
                    ' Get; with nothing pending, that Get writes version.txt.
                    Base.FTPPass = "changed"
                    Click("BtGet")
                    Click("BtExit")
                    Assert.Equal(Base.This.Version, File.ReadAllText(store.Item(dev & "/version.txt")))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub S3GetTakesInTheOfficeDataOnlyWhenItsVersionChanged()
        Using store As New S3Store
            Run(Sub()
                    ' The office data holds a version attribute and two files, one of sites and
                    ' one transaction.
                    Dim office As String = "<FILES Version=""3""><FILE Name=""SITES.txt"">S1" & vbTab & "Front</FILE><FILE Name=""T8103.txt"">" & HD("8103") & "</FILE></FILES>"
                    StartS3(Sub() store.Put(S3Store.User & "/officedata.xml", office))
                    Dim txn As String = Path.Combine(AppFile("DATA"), "T8103.txt")
                    Click("BtGet")
                    Click("BtExit")
                    Assert.Equal("8103", Text("CmbTxn"))
                    ' The site panel shows once SITES.txt has been taken in.
                    Assert.True(CType(Member(Top, "PanSite"), Control).Visible)
                    Assert.Contains("Version=""3""", Base.GetSetting("S3ImportVer", ""))
                    ' The transaction is deleted so the next Get shows whether the office data is
                    ' taken in again; with Version still 3 it is not.
                    File.Delete(txn)
                    Click("BtGet")
                    Click("BtExit")
                    Assert.False(File.Exists(txn))
                    store.Put(S3Store.User & "/officedata.xml", office.Replace("Version=""3""", "Version=""4"""))
                    ' A file that cannot be written is shown, and the office data is taken in again next time.
                    Dim blocked As String = Path.Combine(AppFile("Imports"), "SITES.txt")
                    ' A folder made at the file's path makes that write fail.
                    Directory.CreateDirectory(blocked)
                    Click("BtGet")
                    Click("BtExit")
                    Assert.Single(Boxes)
                    ' After the failure the saved version stays at 3, so the version 4 data is
                    ' taken in on the next Get.
                    Assert.Contains("Version=""3""", Base.GetSetting("S3ImportVer", ""))
                    Directory.Delete(blocked)
                    Click("BtGet")
                    Click("BtExit")
                    ' With the folder gone, the retried Get writes the transaction again.
                    Assert.True(File.Exists(txn))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub OnAStorageCardTheFilesAreReadFromTheFolderSetAsCurrent()
        Dim card As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(card, "in"))
        File.WriteAllText(Path.Combine(card, "in", "T1.txt"), "")
        Dim fp As New Ftp
        ' The Ftp class opened on a local folder treats it as the root, and CWD is relative to it.
        fp.Open(card)
        fp.CWD = "in"
        ' GetFiles returns bare file names, not full paths.
        Assert.Equal(New String() {"T1.txt"}, fp.GetFiles(""))
        Directory.Delete(card, True)
    End Sub

    <Fact>
    Public Sub S3SendPutsTheCountedTransactionInClosed()
        Using store As New S3Store
            Run(Sub()
                    StartS3(Sub() WriteTxn("DATA", "1004", 0, DT("A100", "111", 3, 0)))
                    CountInFull(3)
                    SendFilled()
                    Assert.Empty(Boxes)
                    ' The S3 copy is split on vbCrLf, unlike the FTP copy, which is split on vbLf.
                    Dim sent() As String = File.ReadAllText(store.Item(S3Store.User & "/" & Base.Scanner.SerialNumber & "/closed/T1004.txt")).Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                    Assert.Equal(HD("1004", "Filled"), sent(0))
                    Assert.StartsWith(String.Join(vbTab, "DT", "A100", "111", "A100 item", "Shelf A100", "3", "3"), sent(1))
                    Assert.Empty(Directory.GetFiles(AppFile("Exports")))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub S3WithAWrongPasswordGetsNothingAndTheSettingsTestSaysWhy()
        Using store As New S3Store
            Run(Sub()
                    Dim dev As String = Nothing
                    StartS3(Sub()
                                dev = S3Store.User & "/" & Base.Scanner.SerialNumber
                                store.Put(dev & "/pending/T1005.txt", HD("1005") & vbCrLf)
                            End Sub, pass:="wrong")
                    Click("BtGet")
                    Click("BtExit")
                    ' With a wrong password the pending file is left in the store, nothing reaches
                    ' DATA and no sign-in is kept.
                    Assert.True(File.Exists(store.Item(dev & "/pending/T1005.txt")))
                    Assert.False(File.Exists(Path.Combine(AppFile("DATA"), "T1005.txt")))
                    Assert.Equal("", Base.GetSetting("S3Cred", ""))

                    Click("MuSettings")
                    Click("BtTestS3")
                    ' The settings test tells a wrong password apart from an unknown account.
                    Assert.Equal("Password Invalid", Text("Lbls3status"))
                    CType(Member(Top, "TxtS3User"), Control).Text = "nobody"
                    Click("BtTestS3")
                    Assert.Equal("Account Not Found", Text("Lbls3status"))
                    CType(Member(Top, "TxtS3User"), Control).Text = S3Store.User
                    CType(Member(Top, "TxtS3Pass"), Control).Text = S3Store.Pass
                    Click("BtTestS3")
                    Assert.Equal("S3 Connection Successful", Text("Lbls3status"))
                    ' A successful settings test also writes version.txt to the device folder.
                    Assert.Equal(Base.This.Version, File.ReadAllText(store.Item(dev & "/version.txt")))
                    ' With the sign-in kept, a wrong password typed for the same account is asked again.
                    CType(Member(Top, "TxtS3Pass"), Control).Text = "wrong"
                    Click("BtTestS3")
                    ' A kept sign-in is not used when the typed password differs for the same
                    ' account.
                    Assert.Equal("Password Invalid", Text("Lbls3status"))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub OfficeIdSignsInWithTheSavedPasswordAndDownloadsTheOfficeName()
        Using store As New S3Store
            Run(Sub()
                    ' TType is "0" here, yet the Office ID screen still signs in with the saved
                    ' FTPUser and FTPPass.
                    StartWith(Sub() store.Put(S3Store.User & "/" & Base.Scanner.SerialNumber & "/deviceinfo.txt", "Harbour Street Office" & vbCrLf & "second line"),
                              "TType", "0", "FTPUser", S3Store.User, "FTPPass", S3Store.Pass)
                    Click("MuOffice")
                    Assert.IsType(Of FrmOfficeID)(Top)
                    Assert.Equal(Base.Scanner.SerialNumber, Text("Label2"))
                    ' Before an update the office label shows Device Unknown.
                    Assert.Equal("Device Unknown", Text("Label4"))
                    Click("BtUpdate")
                    ' Only the first line of deviceinfo.txt is shown and saved as OfficeName.
                    Assert.Equal("Harbour Street Office", Text("Label4"))
                    Assert.Equal("Harbour Street Office", Base.GetSetting("OfficeName", ""))
                    Assert.NotEqual("", Base.GetSetting("S3Cred", ""))
                End Sub)
        End Using
    End Sub

End Class
