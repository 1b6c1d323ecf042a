' Moves transaction files between the Imports and Exports folders under the application path, the
' scan data directory and an FTP or S3 server. Init reads its parameter and TranType to choose
' fetch or send mode, the working folder and the captions, then calls Timer_Tick to fill the list
' of waiting files. BtExit_Click runs one transfer for the current TranType and closes the form:
' fetches end by moving files into ScanData.DataDir, and sends delete each local file only after
' its upload succeeds. Timer_Tick re-arms the timer only while mTimer is True. S3 credentials and
' the last office-data import are kept as settings text, written through StringStream Save events.
Imports System.IO
Imports S3

Public Class FrmIO
    Inherits MForm
    ''' <summary>
    ''' Imports or Exports folder under This.AppPath. Timer_Tick, Import, Export and the transfer
    ''' methods all read from or write to it.
    ''' </summary>
    Private DirPath As String
    ''' <summary>
    ''' True for fetch (Get) mode and False for send mode. It picks which transfer BtExit_Click runs
    ''' and whether the settings and site files are listed.
    ''' </summary>
    Private Fetch As Boolean
    Private m_filetosend As List(Of String)
    ''' <summary>
    ''' Tells Timer_Tick whether to re-enable the timer. Only the TranType &lt; 1 path of Init sets
    ''' it, so in every other case the list is built once.
    ''' </summary>
    Private mTimer As Boolean
    ''' <summary>
    ''' Backing field for ShowBar. The setter compares against it so repeated calls do nothing.
    ''' </summary>
    Private m_sb As Boolean = False

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.


    End Sub

    ''' <summary>
    ''' With TranType &lt; 1, param is read as a Boolean fetch flag, and any conversion failure is
    ''' swallowed. Otherwise a List(Of String) means send those files, and anything else means a
    ''' plain fetch. Every path ends with one direct Timer_Tick so the list is filled before the
    ''' first tick.
    ''' </summary>
    Public Overrides Sub Init(ByVal param As Object)
        MyBase.init(param)
        If TranType < 1 Then
            If ((param IsNot Nothing)) Then
                Try
                    Fetch = CBool(param)
                    ' The reload menu is offered only in send mode, where PrepareExports has just
                    ' rebuilt the Exports folder.
                    MuReloadVisible = Not (Fetch)
                    If (Fetch) Then
                        DirPath = (This.AppPath & "\Imports")
                        Me.Text = "Get " & This.Transaction & "s"
                        Label1.Text = This.Transaction & "s to Get"
                    Else
                        Me.Text = "Send " & This.Transaction & "s"
                        DirPath = (This.AppPath & "\Exports")
                        Label1.Text = This.Transaction & "s to Send"
                        PrepareExports()
                    End If
                Catch ex As Exception

                End Try
            End If
            mTimer = True
            BtExit.Enabled = True
        Else
            If (TypeOf param Is List(Of String)) Then
                Fetch = False
                MuReloadVisible = False
                DirPath = (This.AppPath & "\Exports")

                ' Each listed file is moved into Exports so the send path finds it there.
                ' File.Move throws if a file of that name already exists, and the error is
                ' swallowed, so that source file stays where it was.
                For Each fn As String In CType(param, List(Of String))
                    Try
                        System.IO.File.Move(fn, System.IO.Path.Combine(DirPath, System.IO.Path.GetFileName(fn)))
                    Catch ex As Exception
                    End Try
                Next fn

                Me.Text = "Send " & This.Transaction & "s"
                Label1.Text = This.Transaction & "s to Send"
                BtExit.Enabled = True
            Else
                'Standard fetch
                Fetch = True
                MuReloadVisible = False
                DirPath = (This.AppPath & "\Imports")

                Me.Text = "Get " & This.Transaction & "s"
                Label1.Text = This.Transaction & "s to Get"
                BtExit.Enabled = True
            End If
        End If
        Timer_Tick(Me, New EventArgs)
    End Sub
    ''' <summary>
    ''' For TranType &lt; 1 the polling is stopped and the list refreshed one last time, and the
    ''' reload item is put back on the menu.
    ''' </summary>
    Protected Overrides Sub CleanUp()
        MyBase.CleanUp()
        If TranType < 1 Then

            mTimer = False
            Timer_Tick(Me, New EventArgs)
            MuReloadVisible = True
        End If
    End Sub

    ''' <summary>
    ''' The item counts as visible when it is in the menu. The setter only changes the menu when the
    ''' state differs, so MuReload is never added twice.
    ''' </summary>
    Private Property MuReloadVisible()
        Get
            Return mu.MenuItems.Contains(MuReload)
        End Get
        Set(ByVal value)
            If (mu.MenuItems.Contains(MuReload) <> value) Then
                If value Then
                    mu.MenuItems.Add(MuReload)
                Else
                    mu.MenuItems.Remove(MuReload)
                End If
            End If
        End Set
    End Property

    Private Sub Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer.Tick
        Dim sb As New System.Text.StringBuilder
        ' The timer is off while the list is built, so a long directory scan cannot stack up
        ' ticks. The last line turns it back on only if mTimer is set.
        Timer.Enabled = False

        If (Fetch) Then
            If (File.Exists(Path.Combine(DirPath, "SETTINGS.txt"))) Then
                sb.Append("Settings")
                sb.Append(vbCrLf)
            End If
        End If


        If (Fetch) Then
            If (File.Exists(Path.Combine(DirPath, "SITES.txt"))) Then
                sb.Append("Site List")
                sb.Append(vbCrLf)
            End If
        End If

        Try
            ' Each shown name drops the folder, the separator and the first character of the file
            ' name, then cuts PatternLen - 1 characters off the end. Underscores become two
            ' spaces. For example, with a 10-character DirPath, the file T001_2.txt and PatternLen
            ' 5, the substring starts at index 12 with length 5, giving 001_2, which shows as "001
            ' 2".
            For Each cf As String In Directory.GetFiles(DirPath, This.Pattern)
                If (Path.GetFileName(cf).ToUpper <> "SITES.TXT" AndAlso Path.GetFileName(cf).ToUpper <> "SETTINGS.TXT") Then
                    ' A name too short for this substring, or a missing folder, throws. The catch
                    ' below then stops the loop, and only the entries gathered so far are shown.
                    sb.Append(Replace(cf.Substring(DirPath.Length + 2, cf.Length - This.PatternLen - DirPath.Length - 1), "_", "  "))
                    sb.Append(vbCrLf)
                End If
            Next cf
        Catch ex As Exception

        End Try

        Try
            ' Removes the trailing CrLf. On an empty builder the negative start index throws, and
            ' the catch leaves the text empty.
            sb.Remove(sb.Length - 2, 2)
        Catch ex As Exception
        End Try

        ' The text box is assigned only when its contents change, so an unchanged list is not
        ' redrawn on every tick.
        If (sb.ToString <> txtList.Text) Then
            txtList.Text = sb.ToString
        End If

        ' Yields the rest of the time slice to other threads before the timer is re-armed.
        System.Threading.Thread.Sleep(0)

        Timer.Enabled = mTimer
    End Sub

    Private Sub BtExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtExit.Click
        ' Ftp and S3 call their own transfer methods. The remote fetches end by calling Import
        ' themselves. Any other type stops polling, refreshes once and then moves the files
        ' locally. The form closes after every case.
        Select Case TranType
            Case FrmSettings.TranType.Ftp
                If Fetch Then
                    GetFiles()
                Else
                    PutFiles()
                End If
            Case FrmSettings.TranType.S3
                If (Fetch) Then
                    S3GetFiles()
                Else
                    S3PutFiles()
                End If
            Case Else

                mTimer = False
                Timer_Tick(Me, New EventArgs)
                If Fetch Then
                    Import()
                Else
                    Export()
                End If
        End Select
        Close(FormsType.Back, Nothing)
    End Sub

    ''' <summary>
    ''' Each pattern file other than SITES.txt and SETTINGS.txt is moved into ScanData.DataDir. A
    ''' move that fails, for example because the target name exists, is skipped and leaves the file
    ''' in the folder. The list is refreshed after each successful move.
    ''' </summary>
    Private Sub Import()
        For Each cf As String In Directory.GetFiles(DirPath, This.Pattern)
            If (Path.GetFileName(cf).ToUpper <> "SITES.TXT" AndAlso Path.GetFileName(cf).ToUpper <> "SETTINGS.TXT") Then
                Try
                    System.IO.File.Move(cf, Path.Combine(ScanData.DataDir, System.IO.Path.GetFileName(cf)))
                    Timer_Tick(Me, New EventArgs)
                Catch ex As Exception

                End Try
            End If
        Next

        Dim expectedsites As String = Path.Combine(DirPath, "SITES.txt")
        If (File.Exists(expectedsites)) Then

            Dim targetSites As String = Path.Combine(ScanData.DataDir, Path.GetFileName(expectedsites))
            ' File.Move does not overwrite, so the old site list is deleted first for the new one
            ' to take its place.
            If (File.Exists(targetSites)) Then
                Try
                    File.Delete(targetSites)
                Catch ex As Exception
                End Try
            End If
            Try
                File.Move(expectedsites, targetSites)
                Timer_Tick(Me, New EventArgs)
            Catch ex As Exception
            End Try

            ' The site table is reloaded once the file has been handled, even if the move above
            ' failed.
            Data.Sites.Fill()
        End If


        Dim expectedsettings As String = Path.Combine(DirPath, "SETTINGS.txt")
        If (File.Exists(expectedsettings)) Then

            ' Deleted first for the same reason as the site list. The settings are only moved here
            ' and are not reloaded.
            Dim targetSettings As String = Path.Combine(ScanData.DataDir, Path.GetFileName(expectedsettings))
            If (File.Exists(targetSettings)) Then
                Try
                    File.Delete(targetSettings)
                Catch ex As Exception
                End Try
            End If
            Try
                File.Move(expectedsettings, targetSettings)
                Timer_Tick(Me, New EventArgs)
            Catch ex As Exception
            End Try
        End If

    End Sub

    Private Sub Export()
        Dim tempdir As String = IO.Path.Combine(This.AppPath, "TEMP")
        ' Removes the status file that PrepareExports wrote for this send.
        File.Delete(IO.Path.Combine(DirPath, "LStat.txt"))

        'move any invoice file we are exporting to temp storage if it exists
        'this prevents 2 exports in a row to the same file
        For Each exportdata As String In Directory.GetFiles(DirPath, This.Pattern)
            If (Path.GetFileName(exportdata).ToUpper <> "SITES.TXT") Then
                Try
                    System.IO.File.Move(exportdata, Path.Combine(tempdir, Path.GetFileName(exportdata)))
                Catch ex As Exception

                End Try
            End If
        Next

        ' A data file is deleted only when no copy of it was moved into TEMP, that is, when its
        ' copy was no longer in Exports. Files whose copies were still waiting keep their data.
        For Each cf As String In Directory.GetFiles(ScanData.DataDir, This.Pattern)
            If (Path.GetFileName(cf).ToUpper <> "SITES.TXT") Then
                Try
                    If Not (File.Exists(Path.Combine(tempdir, Path.GetFileName(cf)))) Then
                        System.IO.File.Delete(cf)
                    End If
                Catch ex As Exception

                End Try
            End If
        Next

        ' Empties TEMP completely, including any files that were not moved there by this method.
        For Each removeexportdata As String In Directory.GetFiles(tempdir)
            Try
                System.IO.File.Delete(removeexportdata)
            Catch ex As Exception

            End Try
        Next

    End Sub

    ''' <summary>
    ''' While the bar is shown, the exit button is hidden and the wait cursor is set. Refresh
    ''' repaints the controls at once, because the transfers run on the UI thread.
    ''' </summary>
    Private Property ShowBar() As Boolean
        Get
            Return m_sb
        End Get
        Set(ByVal Value As Boolean)
            If (m_sb <> Value) Then
                m_sb = Value
                PnBar.Visible = Value
                LblStatus.Visible = Value
                BtExit.Visible = Not Value
                If (Value) Then
                    Cursor.Current = Cursors.WaitCursor
                    PnBar.Refresh()
                    LblStatus.Refresh()
                Else
                    BtExit.Refresh()
                    Cursor.Current = Cursors.Default
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The bar steps from 0 to 10 as the connection is built. Under the server's current directory
    ''' it creates a folder named by Scanner.SerialNumber and enters it. Inside that it creates
    ''' FTPDir, uploads VersionFile as Version.txt and creates the DATA subfolder. On any error it
    ''' shows the message, closes the connection and returns Nothing.
    ''' </summary>
    Private Function OpenFTP() As Ftp
        PB.Maximum = 10
        PB.Value = 0
        LblStatus.Text = "Connecting to Server..."
        Me.ShowBar = True
        Dim fp As New Ftp
        Try
            fp.Open(FTPHost, FTPPort, FTPUser, FTPPass, FTPIsP)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        End Try

        ' If Open returns without error but isOpen is False, the unopened instance is still
        ' returned. Callers test only for Nothing.
        If (fp.isOpen) Then
            PB.Value = 3
            ' fp.CWD is changed only to this serial folder. The FTPDir and DATA paths below are
            ' only built, so callers start from the serial folder.
            Dim endir As String = Ftp.PathCombine(fp.CWD, Scanner.SerialNumber)
            PB.Value = 4
            Try
                fp.MkDir(endir)
                PB.Value = 5
                fp.CWD = endir
            Catch ex As Exception
                MsgBox(ex.Message)
                Try : fp.Close() : Catch : End Try
                Return Nothing
            End Try
            PB.Value = 6
            'version file
            Try
                If (fp.CWD = endir) Then
                    PB.Value = 7
                    endir = Ftp.PathCombine(endir, This.FTPDir)
                    fp.MkDir(endir)
                    PB.Value = 8
                    fp.PutFile(VersionFile, Ftp.PathCombine(endir, "Version.txt"), Ftp.FtpTranferTypes.ASCII)
                    endir = Ftp.PathCombine(endir, "DATA")
                    fp.MkDir(endir)
                    PB.Value = 9
                End If
            Catch ex As Exception
                MsgBox(ex.Message)
                Try : fp.Close() : Catch : End Try
                Return Nothing
            End Try
            
            LblStatus.Text = "Ftp Connected Sucessfully"
            PB.Value = 10
        End If
        PB.Value = PB.Maximum
        Return fp
    End Function


    ''' <summary>
    ''' Downloads every *.txt from serial/FTPDir/DATA into the Imports folder. Each remote file is
    ''' deleted only after its own download succeeds. Per-file errors are shown and the loop goes
    ''' on. Import runs even when the connection failed, so files already waiting are still moved
    ''' into the data directory.
    ''' </summary>
    Private Sub GetFiles()
        BtExit.Enabled = False
        Dim fp As Ftp = OpenFTP()
        ' This local named Path hides System.IO.Path, so the file-path calls below are fully
        ' qualified.
        Dim Path As String = String.Empty
        Dim files As String() = Nothing

        If (fp IsNot Nothing) Then
            LblStatus.Text = "Getting Files"
            Try
                Path = Ftp.PathCombine(fp.CWD, This.FTPDir)
                Path = Ftp.PathCombine(Path, "DATA")
                files = fp.GetFiles(Path, "*.txt")
            Catch ex As Exception

            End Try
            If (files IsNot Nothing) AndAlso (files.Length > 0) Then
                PB.Value = 0
                PB.Maximum = files.Length
                For Each f As String In files
                    Dim s As String = Ftp.PathCombine(Path, f)
                    Try
                        fp.GetFile(s, System.IO.Path.Combine(DirPath, System.IO.Path.GetFileName(f)), Ftp.FtpTranferTypes.ASCII)
                        fp.DeleteFile(s)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
                    Timer_Tick(Me, New EventArgs)
                    PB.Value += 1
                Next
            End If
            Try
                fp.Close()
            Catch ex As Exception
            End Try
        End If
        Me.ShowBar = False
        Me.Import()

    End Sub

    ''' <summary>
    ''' Uploads each *.txt in Exports to serial/FTPDir, not DATA, and deletes the local file only
    ''' after its upload succeeds. With no files it returns before connecting.
    ''' </summary>
    Private Sub PutFiles()
        BtExit.Enabled = False
        Dim files As String() = Nothing
        Dim pth As String = String.Empty
        Try
            files = System.IO.Directory.GetFiles(DirPath, "*.txt")
        Catch ex As Exception
        End Try
        If (files Is Nothing) OrElse (files.Length < 1) Then
            ShowBar = False
            Exit Sub
        End If
        LblStatus.Text = "Sending Files"
        Dim fp As Ftp = OpenFTP()
        Try
            ' If OpenFTP returned Nothing, this throws, the error is swallowed, and the Nothing
            ' check below skips the upload.
            pth = Ftp.PathCombine(fp.CWD, This.FTPDir)
        Catch ex As Exception
        End Try
        PB.Value = 0
        PB.Maximum = files.Length
        If Not (fp Is Nothing) Then
            For Each f As String In files
                Dim [of] As String = System.IO.Path.GetFileName(f)
                Try
                    fp.PutFile(f, Ftp.PathCombine(pth, [of]), Ftp.FtpTranferTypes.ASCII)
                    System.IO.File.Delete(f)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
                Timer_Tick(Me, New EventArgs)
                PB.Value += 1
            Next
            Try : fp.Close() : Catch : :
            End Try
        End If

        Me.ShowBar = False
    End Sub
    Dim WithEvents cred As Credentials
    Dim WithEvents sstream As StringStream

    ''' <summary>
    ''' Progress callback used while the office data is written out. The maximum is reset when the
    ''' total changes. Setting a value above the maximum throws, and that is swallowed.
    ''' </summary>
    Private Sub updatecount(ByVal at As Integer, ByVal total As Integer)
        LblStatus.Text = "Getting Settings Files"
        If (PB.Maximum <> total) Then
            PB.Maximum = total
        End If
        Try
            PB.Value = at
        Catch ex As Exception
        End Try
        Timer_Tick(Me, New EventArgs)
    End Sub
    Private srv As S3Service
    ''' <summary>
    ''' Credentials.TryLoad reads and stores its data through the cred event handlers below. Objects
    ''' under user/serial/pending/ are written to Imports and deleted remotely only after
    ''' WriteInFile succeeds. If nothing is listed, This.Version is uploaded to
    ''' user/serial/version.txt instead. The office data is then checked, and Import runs in all
    ''' cases.
    ''' </summary>
    Private Sub S3GetFiles()

        BtExit.Enabled = False
        cred = New Credentials
        PB.Maximum = 10
        PB.Value = 0
        LblStatus.Text = "Connecting to Server..."
        Me.ShowBar = True
        cred.TryLoad()

        If (cred.IsLoaded) Then
            PB.Value = 10
            srv = New S3Service
            srv.AccessKeyID = cred.AccessKeyID
            srv.SecretAccessKey = cred.SecretAccessKey

            LblStatus.Text = "Getting Files"

            Dim files As IList(Of ListEntry) = Nothing
            Dim pth As String = Ftp.PathCombine(cred.User, Ftp.PathCombine(Scanner.SerialNumber, "pending/"))

            Try
                files = srv.ListObjects(This.S3Bucket, pth)

            Catch ex As Exception
            End Try
            If Not (files Is Nothing) AndAlso (files.Count > 0) Then
                PB.Value = 0
                PB.Maximum = files.Count
                For Each f As ListEntry In files
                    Try
                        ' The object key is the prefix joined directly to the entry name.
                        If (WriteInFile(System.IO.Path.Combine(DirPath, System.IO.Path.GetFileName(f.Name)), srv.GetObjectString(This.S3Bucket, pth & f.Name))) Then
                            srv.DeleteObject(This.S3Bucket, pth & f.Name)
                        End If
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
                    Timer_Tick(Me, New EventArgs)
                    PB.Value += 1
                Next
            Else
                Try
                    srv.AddObjectString(This.Version, This.S3Bucket, Ftp.PathCombine(cred.User, Ftp.PathCombine(Scanner.SerialNumber, "version.txt")))
                Catch ex As Exception
                End Try
            End If

            Dim od As FileXmlDocument = Nothing
            Try
                od = New FileXmlDocument(srv.GetObjectStream(This.S3Bucket, Ftp.PathCombine(cred.User, "officedata.xml")))
            Catch ex As Exception

            End Try
            Dim lastImport As New LastImport
            ' The office data is rewritten only when its version or time differs from the last
            ' recorded import. The record is saved only after the write, so a failed write is
            ' shown and retried next time, and the transactions are still imported.
            If Not (od Is Nothing) AndAlso (lastImport.Equals(od) = False) Then
                Try
                    od.WriteToDirectory(Me.DirPath, New FileXmlDocument.CountUpdate(AddressOf updatecount))
                    lastImport.[set](od)
                    lastImport.Save()
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If
            srv = Nothing

        End If
        cred = Nothing
        ' Drops any credential stream created during TryLoad.
        If (sstream IsNot Nothing) Then
            sstream = Nothing
        End If

        Me.ShowBar = False
        Me.Import()
    End Sub

    ''' <summary>
    ''' fn is reduced to its file name and placed in DirPath, overwriting any existing file. It
    ''' returns True only after the data is written and flushed. The error message is shown, and the
    ''' Finally closes the writer or swallows the failure when it was never created.
    ''' </summary>
    Private Function WriteInFile(ByVal fn As String, ByVal data As String) As Boolean
        Dim output As System.IO.StreamWriter = Nothing
        Try
            output = New System.IO.StreamWriter(System.IO.Path.Combine(DirPath, System.IO.Path.GetFileName(fn)), False)
            output.Write(data)
            output.Flush()
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            Try : output.Close() : Catch : End Try
        End Try
        Return False
    End Function


    ''' <summary>
    ''' Uploads the text of each *.txt in Exports to user/serial/closed/name in This.S3Bucket,
    ''' deleting the local file only when the upload succeeds. If there are no files or the
    ''' credentials do not load, nothing is sent and the bar is simply hidden.
    ''' </summary>
    Private Sub S3PutFiles()
        BtExit.Enabled = False
        Dim files As String() = Nothing
        Dim pth As String = String.Empty
        PB.Maximum = 10
        PB.Value = 0
        LblStatus.Text = "Connecting to Server..."
        Me.ShowBar = True
        Try
            files = System.IO.Directory.GetFiles(Me.DirPath, "*.txt")
        Catch ex As Exception
        End Try 'Dir failed to get files 

        If (files IsNot Nothing) AndAlso (files.Length > 0) Then
            PB.Value = 0
            PB.Maximum = files.Length
            cred = New Credentials
            cred.TryLoad()

            Try
                pth = Ftp.PathCombine(cred.User, Ftp.PathCombine(Scanner.SerialNumber, "closed"))
            Catch ex As Exception
            End Try

            If (cred.IsLoaded) Then
                srv = New S3Service
                srv.AccessKeyID = cred.AccessKeyID
                srv.SecretAccessKey = cred.SecretAccessKey

                LblStatus.Text = "Sending Files"

                For Each f As String In files
                    Dim [of] As String = System.IO.Path.GetFileName(f)
                    Try
                        srv.AddObjectString(ReadOutFile(f), This.S3Bucket, Ftp.PathCombine(pth, [of]))
                        System.IO.File.Delete(f)
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
                    Timer_Tick(Me, New EventArgs)
                    PB.Value += 1
                Next

                srv = Nothing
            End If
            cred = Nothing
            If (sstream IsNot Nothing) Then
                sstream = Nothing
            End If

        End If

        Me.ShowBar = False

    End Sub

    ''' <summary>
    ''' Returns the whole file as one string. Errors are passed on, so S3PutFiles shows them and
    ''' keeps the local file.
    ''' </summary>
    Private Function ReadOutFile(ByVal f As String) As String
        Dim input As System.IO.StreamReader = Nothing
        Try
            input = New System.IO.StreamReader(f)
            Return input.ReadToEnd()
        Catch ex As Exception
            Throw ex
        Finally
            Try : input.Close() : Catch : End Try
        End Try
    End Function

    ''' <summary>
    ''' Copies each TRANS row's file into Exports and writes LStat.txt as one line of tab-separated
    ''' TXNID and STATUS pairs, ending with ##STOP##. For example, rows A1/1 and B2/0 give A1, tab,
    ''' 1, tab, B2, tab, 0, tab, ##STOP##.
    ''' </summary>
    Private Sub PrepareExports()
        Dim otxt As New System.Text.StringBuilder
        For Each Row As ScanData.TRANSRow In Data.TRANS.Rows
            ' A copy still in Exports, from a Send that was left without Done, is replaced.
            System.IO.File.Copy(Row.FILENAME, System.IO.Path.Combine(DirPath, System.IO.Path.GetFileName(Row.FILENAME)), True)
            otxt.Append(Row.TXNID)
            otxt.Append(vbTab)
            otxt.Append(Row.STATUS)
            otxt.Append(vbTab)
        Next
        otxt.Append("##STOP##")
        Dim output As New IO.StreamWriter(System.IO.Path.Combine(DirPath, "LStat.txt"), False)
        output.WriteLine(otxt.ToString)
        output.Close()
    End Sub

    ''' <summary>
    ''' Closes with FormsType.Restore, a different close mode from the Back used after a transfer.
    ''' </summary>
    Private Sub MuReload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MuReload.Click
        Me.Close(FormsType.Restore, Nothing)
    End Sub

    Private Sub FrmIO_HotKeyPressed(ByVal key As Integer) Handles Me.HotKeyPressed
        ' Any hot key acts as Reload, but only in send mode and when the transfer type is not Ftp.
        If Not (Fetch) AndAlso (TranType <> FrmSettings.TranType.Ftp) Then
            MuReload_Click(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Credentials are kept in the S3Cred string rather than a file. Reads get a stream over that
    ''' text. Writes get a new StringStream kept in sstream, so its Save event reaches sstream_Save.
    ''' </summary>
    Private Sub cred_GetFileStream(ByVal sender As Object, ByVal e As S3.GetFileStreamEventArgs) Handles cred.GetFileStream
        If (e.IsRead) Then
            e.FileStream = New StringStream(S3Cred)
        Else
            sstream = New StringStream()
            e.FileStream = sstream
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The FTP user and password are reused as the credential login, and Store asks for them to be
    ''' kept.
    ''' </summary>
    Private Sub cred_PromptUserPwd(ByVal sender As Object, ByVal e As S3.PromptUserPwdEventArgs) Handles cred.PromptUserPwd
        e.User = FTPUser
        e.Pwd = FTPPass
        e.Handled = True
        e.Store = True
    End Sub

    ''' <summary>
    ''' Updates the in-memory copy and persists it under the S3Cred setting, so the next TryLoad
    ''' reads the new value.
    ''' </summary>
    Private Sub sstream_Save(ByVal s As String) Handles sstream.Save
        S3Cred = s
        SaveSetting("S3Cred", s)
    End Sub

    ''' <summary>
    ''' Records the version and time of the last office data written out, stored as XML text in the
    ''' S3ImportVer setting. A version of -1 and a date of Nothing mean that nothing has been
    ''' recorded.
    ''' </summary>
    Class LastImport
        Implements IEquatable(Of FileXmlDocument)

        Private m_date As Date?
        Private m_numb As Long = -1
        Private WithEvents sstream As StringStream
        Public Sub New()
            Load()
        End Sub

        ''' <summary>
        ''' Expects text like an S3ImportVer element with an optional Version attribute and the time
        ''' as its content. An empty element, or content that does not convert to a Date, leaves the
        ''' time as Nothing. An empty setting keeps the defaults.
        ''' </summary>
        Public Sub Load()
            Dim xml As String = GetSetting("S3ImportVer", "")
            If Not (String.IsNullOrEmpty(xml)) Then
                Dim input As System.IO.Stream = Nothing
                Dim x As Xml.XmlTextReader = Nothing
                Try
                    input = New StringStream(xml)
                    x = New Xml.XmlTextReader(input)
                    x.WhitespaceHandling = System.Xml.WhitespaceHandling.None
                    x.ReadToFollowing("S3ImportVer")
                    m_numb = GetAttribute(x, "Version", -1)

                    If (x.IsEmptyElement) Then
                        x.Skip()
                        m_date = New Date?
                        Exit Sub
                    End If

                    x.ReadStartElement("S3ImportVer")
                    Try
                        m_date = CType(x.ReadString(), Date)
                    Catch ex As Exception
                        m_date = New Date?
                    End Try
                    x.ReadEndElement()
                Finally
                    Try : x.Close() : Catch : End Try
                    Try : input.Close() : Catch : End Try
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Builds the XML in a StringStream. The setting is written by this class's sstream_Save
        ''' handler when the stream raises Save. A negative version omits the attribute, and a
        ''' missing time writes an empty element, which Load reads back as Nothing.
        ''' </summary>
        Public Sub Save()
            Dim c As Xml.XmlTextWriter = Nothing
            sstream = New StringStream
            Try
                c = New Xml.XmlTextWriter(sstream, System.Text.Encoding.ASCII)

                c.Formatting = Xml.Formatting.Indented

                c.WriteStartDocument()
                c.WriteStartElement("S3ImportVer")
                If (m_numb >= 0) Then
                    c.WriteAttributeString("Version", m_numb.ToString)
                End If

                If (m_date.HasValue) Then
                    c.WriteString(m_date.Value.ToString)
                End If
                c.WriteEndElement()
                c.WriteEndDocument()

            Catch ex As Exception

            End Try
            Try : c.Close() : Catch : End Try
            Try : sstream.Close() : Catch : End Try
            sstream = Nothing
        End Sub

        Public Property Version() As Long
            Get
                Return m_numb
            End Get
            Set(ByVal value As Long)
                m_numb = value
            End Set
        End Property
        Public Property timestamp() As Date?
            Get
                Return m_date
            End Get
            Set(ByVal value As Date?)
                m_date = value
            End Set
        End Property

        Public Shared ReadOnly Property DefaultFile(ByVal path As String) As String
            Get
                Return IO.Path.Combine(path, "SSImpVer.XML")
            End Get
        End Property

        ''' <summary>
        ''' A stored time of Nothing matches only when the other side also has no time. When the
        ''' other side has no time, the time is ignored. For example, stored (3, no time) against
        ''' (3, no time) is True, and stored (-1, no time) against (3, some time) is False, so the
        ''' data is written.
        ''' </summary>
        Public Function Equals(ByVal other As FileXmlDocument) As Boolean Implements System.IEquatable(Of FileXmlDocument).Equals
            If Not (m_date.HasValue) AndAlso (other.Time.HasValue) Then
                Return False
            End If
            If (other.Time.HasValue) AndAlso (m_date <> other.Time.Value) Then
                Return False
            End If

            Return (m_numb = other.Version)
        End Function
        Public Sub [set](ByVal x As FileXmlDocument)
            m_date = x.Time
            m_numb = x.Version
        End Sub

        ''' <summary>
        ''' Returns the attribute as a Long, or Default when it is missing or does not convert. For
        ''' example, "12" gives 12 and "x" gives the default.
        ''' </summary>
        Public Shared Function GetAttribute(ByVal r As System.Xml.XmlReader, ByVal name As String, ByVal [Default] As Long) As Long
            Try
                Dim value As String = r.GetAttribute(name)
                If (value IsNot Nothing) Then
                    Return CType(value, Long)
                End If
            Catch ex As Exception

            End Try
            Return [Default]
        End Function
        ''' <summary>
        ''' Persists the XML text produced by Save under the S3ImportVer setting, which Load reads
        ''' on the next construction.
        ''' </summary>
        Private Sub sstream_Save(ByVal s As String) Handles sstream.Save
            SaveSetting("S3ImportVer", s)
        End Sub
    End Class


    
End Class
