Imports System.IO

''' <summary>
''' Starts the program and holds what every screen shares: the data, the forms, the scanner, the
''' settings and the product profile.
''' </summary>
Public Module Base

#Region " Product "

    ''' <summary>
    ''' The product profile: names, folders and the transaction file mask.
    ''' </summary>
    Public Class Profile
        Public ReadOnly AppName As String = "Mobile Verification"
        Public ReadOnly Version As String = GetType(Profile).Assembly.GetName().Version.ToString()
        Public ReadOnly AppPath As String = Path.GetDirectoryName(GetType(Profile).Assembly.Location)
        Public ReadOnly Transaction As String = "Invoice"
        Public ReadOnly Completed As String = "Filled"
        ''' <summary>
        ''' Transaction files are named T&lt;RefN&gt;.txt; PatternLen counts the "T" and ".txt".
        ''' </summary>
        Public ReadOnly Pattern As String = "T*.txt"
        Public ReadOnly PatternLen As Integer = 5
        Public ReadOnly FTPDir As String = "IC"
        Public ReadOnly S3Bucket As String = "mobileverification"
    End Class

    Public ReadOnly This As New Profile

#End Region

#Region " Shared state "

    Public Data As ScanData
    Public Scanner As ScannerBase.IScanner
    Public CurrentSite As String = String.Empty
    Public CurrentBin As String = String.Empty
    Public StateReader As StreamReader
    Public StateInProgress As Boolean
    Public TopForm As MForm

    Public ReadOnly Property ScrollWidth() As Integer
        Get
            Return CtrlHelper.GetVScrollWidth()
        End Get
    End Property

    Public ReadOnly Property VersionFile() As String
        Get
            Return This.AppPath & "\Version.txt"
        End Get
    End Property

#End Region

#Region " Settings "

    ''' <summary>0 local folders (ActiveSync), 1 FTP, 2 S3.</summary>
    Public TranType As Integer
    Public WKeys As Boolean
    Public FTPHost As String
    Public FTPPort As Integer
    Public FTPUser As String
    Public FTPPass As String
    Public FTPIsP As Boolean
    Public S3Cred As String

    Private ReadOnly Property SettingsFile() As String
        Get
            Return This.AppPath & "\Settings.xml"
        End Get
    End Property

    ''' <summary>
    ''' Settings are string values kept by key in one XML file beside the program.
    ''' </summary>
    Public Function GetSetting(ByVal key As String, ByVal [default] As Object) As String
        Dim doc As Xml.XmlDocument = LoadSettings()
        Dim node As Xml.XmlElement = CType(doc.DocumentElement.SelectSingleNode("setting[@key='" & key & "']"), Xml.XmlElement)
        If node Is Nothing Then Return CStr([default])
        Return node.InnerText
    End Function

    Public Sub SaveSetting(ByVal key As String, ByVal value As Object)
        Dim doc As Xml.XmlDocument = LoadSettings()
        Dim node As Xml.XmlElement = CType(doc.DocumentElement.SelectSingleNode("setting[@key='" & key & "']"), Xml.XmlElement)
        If node Is Nothing Then
            node = doc.CreateElement("setting")
            node.SetAttribute("key", key)
            doc.DocumentElement.AppendChild(node)
        End If
        node.InnerText = CStr(value)
        doc.Save(SettingsFile)
    End Sub

    Private Function LoadSettings() As Xml.XmlDocument
        Dim doc As New Xml.XmlDocument
        If File.Exists(SettingsFile) Then
            doc.Load(SettingsFile)
        Else
            doc.AppendChild(doc.CreateElement("settings"))
        End If
        Return doc
    End Function

    Private Sub ReadSettings()
        TranType = CInt(GetSetting("TType", 0))
        WKeys = CBool(GetSetting("WKeys", False))
        FTPHost = GetSetting("HostURL", String.Empty)
        FTPPort = CInt(GetSetting("FTPPort", Ftp.INTERNET_DEFAULT_FTP_PORT))
        FTPUser = GetSetting("FTPUser", String.Empty)
        FTPPass = GetSetting("FTPPass", String.Empty)
        FTPIsP = CBool(GetSetting("FTPIsP", False))
        S3Cred = GetSetting("S3Cred", String.Empty)
    End Sub

    ''' <summary>
    ''' Appends the error, with the time, to DebugLog.txt beside the program.
    ''' </summary>
    Public Sub WriteLog(ByVal ex As Exception)
        Try
            File.AppendAllText(This.AppPath & "\DebugLog.txt", Now.ToString() & vbTab & ex.ToString() & vbCrLf)
        Catch
        End Try
    End Sub

#End Region

#Region " Forms "

    Private Splash As Splash
    Private Forms As New Dictionary(Of FormsType, MForm)

    Public Sub Main()
        If IsInstanceRunning(This.AppName) Then Return
        Start()
        Application.Run()
        CloseProgram()
    End Sub

    ''' <summary>
    ''' Everything Main does before the message loop: splash, folders, settings, data, scanner,
    ''' every form, then the main screen.
    ''' </summary>
    Public Sub Start()
        Splash = New Splash
        Splash.Show()
        Splash.SetStrings()

        For Each folder As String In New String() {"\Imports", "\Exports", "\TEMP", "\DATA"}
            Directory.CreateDirectory(This.AppPath & folder)
        Next
        ScanData.DataDir = This.AppPath & "\DATA"
        File.WriteAllText(VersionFile, This.Version)
        ReadSettings()

        Data = New ScanData
        Data.Sites.Fill()
        Scanner = New ScannerBase.DeviceScanner

        Forms(FormsType.Main) = New FrmMain
        Forms(FormsType.IO) = New FrmIO
        Forms(FormsType.Settings) = New FrmSettings
        Forms(FormsType.ScanKey) = New FrmScanKeys
        Forms(FormsType.Scan) = New FrmScan
        Forms(FormsType.Detail) = New FrmDetail
        Forms(FormsType.Restore) = New FrmRestore
        Forms(FormsType.List) = New FrmExChoose
        Forms(FormsType.OfficeID) = New FrmOfficeID

        Splash.Hide()
        Splash.Dispose()
        Splash = Nothing

        ShowForm(FormsType.Main, Nothing)
    End Sub

    Public Sub UpdateSplash()
        If Splash IsNot Nothing Then Splash.Next()
    End Sub

    ''' <summary>
    ''' Shows the screen and makes it the top form before its Init runs, because Init may move on
    ''' to another screen at once. None ends the program; Back returns to the main screen.
    ''' </summary>
    Public Sub ShowForm(ByVal frm As FormsType, ByVal Parm As Object)
        Select Case frm
            Case FormsType.None
                TopForm = Nothing
                Application.ExitThread()
                Return
            Case FormsType.Back
                frm = FormsType.Main
        End Select
        Dim f As MForm = Forms(frm)
        TopForm = f
        f.Show()
        f.BringToFront()
        f.Init(Parm)
    End Sub

#End Region

End Module
