' Implements an FTP client component over the native WinINet functions, with a second mode that
' runs the same file operations against a local folder instead of a server. Open creates or adopts
' an internet handle and connects with the host, port, user, password and passive settings held in
' fields; Open(path) switches to the folder mode instead. Every public file and directory method
' first checks isOpen, then either calls System.IO on a path built by MakeCardPath or calls a
' wrapper that picks the W or A entry point from the shared IsW flag. Close releases both handles,
' clears the folder, and returns the component to the closed state that all other calls reject.
' Remote listings are decoded from a raw find buffer by FIND_DATA.
Option Explicit On

Public Class Ftp
    Inherits System.ComponentModel.Component
    ''' <summary>
    ''' True if Windows CE.
    ''' </summary>
    Private Shared IsW As Boolean = Not Ftp.IsWin32
#Region " MS Ftp Functions "
    ''' <summary>
    ''' Enumerates the transfer type.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum FtpTranferTypes
        ''' <summary>
        ''' Transfer is of an unknown type
        ''' </summary>
        ''' <remarks></remarks>
        UNKNOWN = 0
        ''' <summary>
        ''' ASCII transfer
        ''' </summary>
        ''' <remarks></remarks>
        ASCII = 1
        ''' <summary>
        ''' Binary Transfer
        ''' </summary>
        ''' <remarks></remarks>
        BINARY = 2
    End Enum
    ''' <summary>
    ''' Handle from InternetOpen, or one supplied by the caller; IntPtr.Zero means no internet
    ''' session, and Close hands it to m_callback rather than closing it directly.
    ''' </summary>
    Private hInet As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' Connection handle from InternetConnect that every remote FTP call uses; IntPtr.Zero means
    ''' not connected.
    ''' </summary>
    Private hFtp As IntPtr = IntPtr.Zero
    Private m_ip As String
    ''' <summary>
    ''' Local root folder for the folder mode; it is empty or Nothing in FTP mode, and Close resets
    ''' it to empty.
    ''' </summary>
    Private m_storage As String
    ''' <summary>
    ''' Current directory within m_storage for the folder mode, kept with a leading and a trailing
    ''' slash so MakeCardPath can join it to a file name; Open(path) starts it at "/".
    ''' </summary>
    Private m_dir As String
    ''' <summary>
    ''' Defaults to 21, the standard FTP port, until Port or an Open overload changes it.
    ''' </summary>
    Private m_port As Integer = INTERNET_DEFAULT_FTP_PORT
    ''' <summary>
    ''' Login name sent by InternetConnect unless UserName or an Open overload replaces it.
    ''' </summary>
    Private m_user As String = "anonymous"
    Private m_password As String


    ''' <summary>
    ''' Signature of the routine Close uses to release the internet handle, which lets a caller that
    ''' supplied its own handle decide how it is freed.
    ''' </summary>
    Public Delegate Sub CloseHandle(ByVal h As IntPtr)
    ''' <summary>
    ''' Starts as DefaultCloseCallback, so a session this class opened itself is closed with
    ''' InternetCloseHandle.
    ''' </summary>
    Private m_callback As New CloseHandle(AddressOf Me.DefaultCloseCallback)

#Region " Api"
    'INTERNETAPI HINTERNET WINAPI InternetConnect(
    '   IN HINTERNET hInternet,
    '   IN LPCTSTR lpszServerName,
    '   IN INTERNET_PORT nServerPort,
    '   IN LPCTSTR lpszUsername,
    '   IN LPCTSTR lpszPassword,
    '   IN DWORD dwService,
    '   IN DWORD dwFlags,
    '   IN DWORD_PTR dwContext
    '   );
    Private Declare Function InternetConnectW Lib "wininet" (ByVal hInet As IntPtr, _
        ByVal lpszServerName As String, _
        ByVal nServerPort As Integer, _
        ByVal lpszUsername As String, _
        ByVal lpszPassword As String, _
        ByVal dwService As Integer, _
        ByVal dwFlags As Integer, _
        ByRef dwContext As Integer) As IntPtr
    ''' <summary>
    ''' The A variants of each API are called when IsW is False; the W variants are called when it
    ''' is True.
    ''' </summary>
    Private Declare Function InternetConnectA Lib "wininet" (ByVal hInet As IntPtr, _
        ByVal lpszServerName As String, _
        ByVal nServerPort As Integer, _
        ByVal lpszUsername As String, _
        ByVal lpszPassword As String, _
        ByVal dwService As Integer, _
        ByVal dwFlags As Integer, _
        ByRef dwContext As Integer) As IntPtr

    'INTERNETAPI HINTERNET WINAPI InternetOpen(
    '   IN LPCTSTR lpszAgent,
    '   IN DWORD dwAccessType,
    '   IN LPCTSTR lpszProxyName,
    '   IN LPCTSTR lpszProxyBypass,
    '   IN DWORD dwFlags
    '   );
    Private Declare Function InternetOpenW Lib "wininet" (ByVal lpszAgent As String, _
        ByVal dwAccessType As Integer, _
        ByVal lpszProxyName As String, _
        ByVal lpszProxyBypass As String, _
        ByVal dwFlags As Integer) As IntPtr
    Private Declare Function InternetOpenA Lib "wininet" (ByVal lpszAgent As String, _
        ByVal dwAccessType As Integer, _
        ByVal lpszProxyName As String, _
        ByVal lpszProxyBypass As String, _
        ByVal dwFlags As Integer) As IntPtr


    'INTERNETAPI BOOL WINAPI InternetCloseHandle(
    '   IN HINTERNET hInternet
    '   );
    Private Declare Function InternetCloseHandle Lib "wininet" (ByVal hInet As IntPtr) As Boolean

    'INTERNETAPI HINTERNET WINAPI FtpFindFirstFile(
    '   IN HINTERNET hConnect,
    '   IN LPCTSTR lpszSearchFile,
    '   OUT LPWIN32_FIND_DATA lpFindFileData,
    '   IN DWORD dwFlags,
    '   IN DWORD_PTR dwContext
    '   );
    Private Declare Function FtpFindFirstFileW Lib "wininet" (ByVal hConnect As IntPtr, _
        ByVal lpszSearchFile As String, _
        ByVal lpFindFileData() As Byte, _
        ByVal dwFlags As Integer, _
        ByRef dwContext As Integer) As IntPtr
    Private Declare Function FtpFindFirstFileA Lib "wininet" (ByVal hConnect As IntPtr, _
        ByVal lpszSearchFile As String, _
        ByVal lpFindFileData() As Byte, _
        ByVal dwFlags As Integer, _
        ByRef dwContext As Integer) As IntPtr

    'INTERNETAPI BOOL WINAPI InternetFindNextFile(
    '   IN HINTERNET hFind,
    '   OUT LPVOID lpvFindData
    '   );
    Private Declare Function InternetFindNextFileW Lib "wininet" (ByVal hFind As IntPtr, _
        ByVal lpFindFileData() As Byte) As Boolean
    Private Declare Function InternetFindNextFileA Lib "wininet" (ByVal hFind As IntPtr, _
        ByVal lpFindFileData() As Byte) As Boolean

    'BOOL WINAPI FtpCreateDirectory(
    '   IN HINTERNET hConnect,
    '   IN LPCTSTR lpszDirectory
    '   );
    Private Declare Function FtpCreateDirectoryW Lib "wininet" (ByVal hConnect As IntPtr, _
        ByVal lpszDirectory As String) As Boolean
    Private Declare Function FtpCreateDirectoryA Lib "wininet" (ByVal hConnect As IntPtr, _
        ByVal lpszDirectory As String) As Boolean

    'BOOL WINAPI FtpRemoveDirectory(
    '   IN HINTERNET hConnect,
    '   IN LPCTSTR lpszDirectory
    '   );
    Private Declare Function FtpRemoveDirectoryW Lib "wininet" (ByVal hConnect As IntPtr, _
        ByVal lpszDirectory As String) As Boolean
    Private Declare Function FtpRemoveDirectoryA Lib "wininet" (ByVal hConnect As IntPtr, _
        ByVal lpszDirectory As String) As Boolean

    'BOOL WINAPI FtpPutFile(
    '   IN HINTERNET hConnect,
    '   IN LPCTSTR lpszLocalFile,
    '   IN LPCTSTR lpszNewRemoteFile,
    '   IN DWORD dwFlags,
    '   IN DWORD_PTR dwContext
    '   );
    Private Declare Function FtpPutFileW Lib "wininet" (ByVal hFtp As IntPtr, _
        ByVal lpszLocalFile As String, _
        ByVal lpszNewRemoteFile As String, _
        ByVal dwFlags As Integer, _
        ByRef dwContext As Integer) As Boolean
    Private Declare Function FtpPutFileA Lib "wininet" (ByVal hFtp As IntPtr, _
        ByVal lpszLocalFile As String, _
        ByVal lpszNewRemoteFile As String, _
        ByVal dwFlags As Integer, _
        ByRef dwContext As Integer) As Boolean

    'BOOL WINAPI FtpGetFile(
    '   IN HINTERNET hConnect,
    '   IN LPCTSTR lpszRemoteFile,
    '   IN LPCTSTR lpszNewFile,
    '   IN BOOL fFailIfExists,
    '   IN DWORD dwFlagsAndAttributes,
    '   IN DWORD dwFlags,
    '   IN DWORD_PTR dwContext
    '   );
    Private Declare Function FtpGetFileW Lib "wininet" (ByVal hFtp As IntPtr, _
        ByVal lpszRemoteFile As String, _
        ByVal lpszNewFile As String, _
        ByVal fFailIfExists As Boolean, _
        ByVal dwFlagsAndAttributes As Integer, _
        ByVal dwFlags As Integer, _
        ByRef dwContext As Integer) As Boolean
    Private Declare Function FtpGetFileA Lib "wininet" (ByVal hFtp As IntPtr, _
        ByVal lpszRemoteFile As String, _
        ByVal lpszNewFile As String, _
        ByVal fFailIfExists As Boolean, _
        ByVal dwFlagsAndAttributes As Integer, _
        ByVal dwFlags As Integer, _
        ByRef dwContext As Integer) As Boolean

    'BOOL WINAPI FtpDeleteFile(
    '   IN HINTERNET hConnect,
    '   IN LPCTSTR lpszFileName
    '   );
    Private Declare Function FtpDeleteFileW Lib "wininet" (ByVal hConnect As IntPtr, _
        ByVal lpszFileName As String) As Boolean
    Private Declare Function FtpDeleteFileA Lib "wininet" (ByVal hConnect As IntPtr, _
        ByVal lpszFileName As String) As Boolean

    'BOOL WINAPI FtpGetCurrentDirectory(
    '   IN HINTERNET hConnect,
    '   OUT LPTSTR lpszCurrentDirectory,
    '   IN OUT LPDWORD lpdwCurrentDirectory
    '   );
    Private Declare Function FtpGetCurrentDirectoryW Lib "wininet" (ByVal hConnect As IntPtr, _
        ByVal lpszCurrentDirectory() As Byte, _
        ByRef lpdwCurrentDirectory As Integer) As Boolean
    Private Declare Function FtpGetCurrentDirectoryA Lib "wininet" (ByVal hConnect As IntPtr, _
        ByVal lpszCurrentDirectory() As Byte, _
        ByRef lpdwCurrentDirectory As Integer) As Boolean

    'BOOL WINAPI FtpSetCurrentDirectory(
    '   IN HINTERNET hConnect,
    '   IN LPCTSTR lpszDirectory
    '   );
    Private Declare Function FtpSetCurrentDirectoryW Lib "wininet" (ByVal hConnect As IntPtr, _
        ByVal lpszDirectory As String) As Boolean
    Private Declare Function FtpSetCurrentDirectoryA Lib "wininet" (ByVal hConnect As IntPtr, _
        ByVal lpszDirectory As String) As Boolean
#End Region
#Region " Api Constants"
    ''' <summary>
    ''' Access type passed to InternetOpen, asking for a direct connection with no proxy.
    ''' </summary>
    Private Const INTERNET_OPEN_TYPE_DIRECT As Integer = 1

    Public Const INTERNET_DEFAULT_FTP_PORT As Integer = 21

    Private Const INTERNET_SERVICE_FTP As Integer = 1
    ''' <summary>
    ''' Passive-mode flag for InternetConnect; it is also the only non-zero value m_flags ever
    ''' takes.
    ''' </summary>
    Private Const INTERNET_FLAG_PASSIVE As Integer = &H8000000
    Private Const FILE_ATTRIBUTE_DIRECTORY As Integer = &H10
    Private Const FILE_ATTRIBUTE_NORMAL As Integer = &H80

    ''' <summary>
    ''' Added to the PutFile flags so the upload is not written to the WinINet cache.
    ''' </summary>
    Private Const INTERNET_FLAG_DONT_CACHE As Integer = &H4000000
#End Region
    ''' <summary>
    ''' Flags passed to InternetConnect; the Passive property switches it between this flag and 0.
    ''' </summary>
    Private m_flags As Integer = Ftp.INTERNET_FLAG_PASSIVE
#End Region
#Region "Properties"

    ''' <summary>
    ''' Returns true if you have opened the ftp connection.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property isInternetOpen() As Boolean
        Get
            ' Non-zero means InternetOpen succeeded or a caller supplied a handle.
            Return Not hInet.Equals(IntPtr.Zero)
        End Get
    End Property
    Private ReadOnly Property isFtpOpen() As Boolean
        Get
            Return Not hFtp.Equals(IntPtr.Zero)
        End Get
    End Property
    Private ReadOnly Property IsStorageOpen() As Boolean
        Get
            ' The folder mode counts as open only while m_storage is non-empty and the folder
            ' still exists on disk, so removing the folder closes the mode without a call to
            ' Close.
            If String.IsNullOrEmpty(m_storage) OrElse Not System.IO.Directory.Exists(m_storage) Then
                Return False
            End If
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Returns true if the ftp connection is open.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property isOpen() As Boolean
        Get
            ' The empty branch falls through to True when both handles are set. Otherwise the
            ' result is True only if the storage folder exists. For example, with no handles and
            ' m_storage set to an existing folder, the result is True.
            If isFtpOpen AndAlso isInternetOpen Then
            ElseIf Not IsStorageOpen Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the IP to connect to.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property HostIP() As String
        Get
            Return m_ip
        End Get
        Set(ByVal value As String)
            m_ip = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the port to connect to.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Port() As Integer
        Get
            Return m_port
        End Get
        Set(ByVal value As Integer)
            m_port = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the username to login with.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property UserName() As String
        Get
            Return m_user
        End Get
        Set(ByVal value As String)
            m_user = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the password to login with.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Password() As Object
        Get
            Return m_password
        End Get
        Set(ByVal value As Object)
            ' The value is converted with CStr, so any object assigned here is stored as its
            ' string form.
            m_password = CStr(value)
        End Set
    End Property

    Private Sub CheckOpen(ByVal memname As String)
        ' Guard at the top of most public operations; the member name given here is placed in the
        ' exception message.
        If Not isOpen Then Throw New FtpClosedException(memname)
    End Sub
    ''' <summary>
    ''' Gets or sets if ftp is in passive mode.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Passive() As Boolean
        Get
            ' Reads True only while m_flags is exactly the passive flag.
            Return m_flags = Ftp.INTERNET_FLAG_PASSIVE
        End Get
        Set(ByVal value As Boolean)
            If value Then
                m_flags = INTERNET_FLAG_PASSIVE
            Else
                m_flags = 0
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns true if the you are running win32.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property IsWin32() As Boolean
        Get
            Try
                ' Compares the uppercased full name of the assembly that defines Integer against a
                ' fixed ending. Any exception while reading it makes the property False, which in
                ' turn makes IsW True.
                Return GetType(Integer).Assembly.FullName.ToUpper.EndsWith("B77A5C561934E089")
            Catch ex As Exception

            End Try
            Return False
        End Get
    End Property
#End Region
#Region "Api Calls"
    ''' <summary>
    ''' Each wrapper in this region forwards its arguments unchanged to the W or A declaration,
    ''' chosen by IsW, so callers never pick an entry point themselves.
    ''' </summary>
    Private Function InternetConnect(ByVal hInet As IntPtr, _
        ByVal lpszServerName As String, _
        ByVal nServerPort As Integer, _
        ByVal lpszUsername As String, _
        ByVal lpszPassword As String, _
        ByVal dwService As Integer, _
        ByVal dwFlags As Integer, _
        ByRef dwContext As Integer) As IntPtr
        If IsW Then
            Return InternetConnectW(hInet, lpszServerName, nServerPort, lpszUsername, _
                lpszPassword, dwService, dwFlags, dwContext)
        End If
        Return InternetConnectA(hInet, lpszServerName, nServerPort, lpszUsername, _
            lpszPassword, dwService, dwFlags, dwContext)
    End Function
    Private Function InternetOpen(ByVal lpszAgent As String, _
        ByVal dwAccessType As Integer, _
        ByVal lpszProxyName As String, _
        ByVal lpszProxyBypass As String, _
        ByVal dwFlags As Integer) As IntPtr
        If IsW Then
            Return InternetOpenW(lpszAgent, dwAccessType, _
                lpszProxyName, lpszProxyBypass, dwFlags)
        End If
        Return InternetOpenA(lpszAgent, dwAccessType, _
            lpszProxyName, lpszProxyBypass, dwFlags)
    End Function
    ''' <summary>
    ''' Fills lpFindFileData in place with the first match and returns a search handle, or
    ''' IntPtr.Zero when nothing is found; the handle must later be released with
    ''' InternetCloseHandle.
    ''' </summary>
    Private Function FtpFindFirstFile(ByVal hConnect As IntPtr, _
        ByVal lpszSearchFile As String, _
        ByVal lpFindFileData() As Byte, _
        ByVal dwFlags As Integer, _
        ByRef dwContext As Integer) As IntPtr
        If IsW Then
            Return FtpFindFirstFileW(hConnect, lpszSearchFile, _
                lpFindFileData, dwFlags, dwContext)
        End If
        Return FtpFindFirstFileA(hConnect, lpszSearchFile, _
            lpFindFileData, dwFlags, dwContext)
    End Function
    ''' <summary>
    ''' Overwrites the same buffer with the next match; a False result ends the enumeration.
    ''' </summary>
    Private Function InternetFindNextFile(ByVal hFind As IntPtr, _
        ByVal lpFindFileData() As Byte) As Boolean
        If IsW Then
            Return InternetFindNextFileW(hFind, lpFindFileData)
        End If
        Return InternetFindNextFileA(hFind, lpFindFileData)
    End Function
    Private Function FtpCreateDirectory(ByVal hConnect As IntPtr, _
        ByVal lpszDirectory As String) As Boolean
        If IsW Then
            Return FtpCreateDirectoryW(hConnect, lpszDirectory)
        End If
        Return FtpCreateDirectoryA(hConnect, lpszDirectory)
    End Function
    Private Function FtpRemoveDirectory(ByVal hConnect As IntPtr, _
        ByVal lpszDirectory As String) As Boolean
        If IsW Then
            Return FtpRemoveDirectoryW(hConnect, lpszDirectory)
        End If
        Return FtpRemoveDirectoryA(hConnect, lpszDirectory)
    End Function
    Private Function FtpPutFile(ByVal hFtp As IntPtr, _
        ByVal lpszLocalFile As String, _
        ByVal lpszNewRemoteFile As String, _
        ByVal dwFlags As Integer, _
        ByRef dwContext As Integer) As Boolean
        If IsW Then
            Return FtpPutFileW(hFtp, lpszLocalFile, _
                lpszNewRemoteFile, dwFlags, dwContext)
        End If
        Return FtpPutFileA(hFtp, lpszLocalFile, _
            lpszNewRemoteFile, dwFlags, dwContext)
    End Function
    Private Function FtpGetFile(ByVal hFtp As IntPtr, _
        ByVal lpszRemoteFile As String, _
        ByVal lpszNewFile As String, _
        ByVal fFailIfExists As Boolean, _
        ByVal dwFlagsAndAttributes As Integer, _
        ByVal dwFlags As Integer, _
        ByRef dwContext As Integer) As Boolean
        If IsW Then
            Return FtpGetFileW(hFtp, lpszRemoteFile, _
                lpszNewFile, fFailIfExists, dwFlagsAndAttributes, _
                dwFlags, dwContext)
        End If
        Return FtpGetFileA(hFtp, lpszRemoteFile, _
            lpszNewFile, fFailIfExists, dwFlagsAndAttributes, _
            dwFlags, dwContext)
    End Function
    Private Function FtpDeleteFile(ByVal hConnect As IntPtr, _
        ByVal lpszFileName As String) As Boolean
        If IsW Then
            Return FtpDeleteFileW(hConnect, lpszFileName)
        End If
        Return FtpDeleteFileA(hConnect, lpszFileName)
    End Function
    Private Function FtpGetCurrentDirectory(ByVal hConnect As IntPtr, _
        ByRef lpszCurrentDirectory As String) As Boolean
        ' The buffer holds 300 characters, two bytes each for the W call: 300 * 2 = 600 bytes. The
        ' call rewrites length with the number of characters it wrote, which limits the decode, and
        ' trailing nulls are trimmed.
        Dim length As Integer = 300
        Dim Buffer(length * 2 - 1) As Byte
        If IsW Then
            ReDim Buffer(length * 2 - 1)
            If FtpGetCurrentDirectoryW(hConnect, Buffer, length) Then
                lpszCurrentDirectory = System.Text.Encoding.Unicode.GetString( _
                    Buffer, 0, 2 * length).TrimEnd(New Char() {ChrW(0)})
                Return True
            End If
        Else
            ' The A call writes one byte per character, so 300 bytes hold the 300 characters
            ' announced in length.
            ReDim Buffer(length - 1)
            If FtpGetCurrentDirectoryA(hConnect, Buffer, length) Then
                lpszCurrentDirectory = System.Text.Encoding.ASCII.GetString( _
                    Buffer, 0, length).TrimEnd(New Char() {ChrW(0)})
                Return True
            End If
        End If
        Return False
    End Function
    Private Function FtpSetCurrentDirectory(ByVal hConnect As IntPtr, _
        ByVal lpszDirectory As String) As Boolean
        If IsW Then
            Return FtpSetCurrentDirectoryW(hConnect, lpszDirectory)
        End If
        Return FtpSetCurrentDirectoryA(hConnect, lpszDirectory)
    End Function
#End Region
    ''' <summary>
    ''' Returns the text before the last slash or backslash. For "/a/b" the index is 2 and the
    ''' result is "/a"; for "/a" the index is 0 and the root "/" is kept.
    ''' </summary>
    Public Shared Function GetParrentDirectory(ByVal path As String) As String
        Dim slashIndex As Integer = path.LastIndexOfAny(New Char() {"\"c, "/"c})
        Select Case slashIndex
            Case 0
                Return path.Substring(0, 1)
            Case Is > 0
                Return path.Substring(0, slashIndex)
            Case Else
                Return CStr(slashIndex)
        End Select
    End Function
    ''' <summary>
    ''' Opens the ftp connection.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Open()
        ' An earlier connection or card folder is closed first, so its handles are released and
        ' the new connection is the one used.
        Close()
        m_callback = New CloseHandle(AddressOf Me.DefaultCloseCallback)

        Err.Clear()

        ' The agent name is a fixed string, the access is direct with no proxy names, and no flags
        ' are set; if this fails the method throws before any connection is tried.
        hInet = InternetOpen("IxrorelFtpLib", INTERNET_OPEN_TYPE_DIRECT, String.Empty, String.Empty, 0)

        If Not isInternetOpen Then
            Throw New WindowsException()
        End If

        Err.Clear()

        ' Uses whatever host, port, credentials and passive flag the properties hold at this
        ' moment, so they must be set before this overload is called.
        hFtp = InternetConnect(hInet, m_ip, m_port, m_user, m_password, _
            INTERNET_SERVICE_FTP, m_flags, 0)

        If Not isFtpOpen Then
            ' The error is read before Close releases the internet handle and replaces it.
            Dim ex As New WindowsException()
            Close()
            Throw ex
        End If
    End Sub
    ''' <summary>
    ''' Opens the ftp connection on a storage device.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Open(ByVal path As String)
        ' Only the folder fields change here, so no handle is opened; isOpen becomes True once the
        ' folder exists, and later operations take their System.IO branches.
        m_storage = path
        m_dir = "/"
    End Sub
    ''' <summary>
    ''' Opens the ftp connection using an existing connection.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Open(ByVal Connection As IntPtr, Optional ByVal CloseCallback As CloseHandle = Nothing)
        ' Adopts a handle owned elsewhere; unlike Open(), no Close is done first, so existing
        ' handles in hFtp and hInet are overwritten without being released.
        hInet = Connection
        ' A caller-supplied callback takes over releasing the adopted handle when Close runs;
        ' without one, Close releases it with InternetCloseHandle.
        If CloseCallback Is Nothing Then
            m_callback = New CloseHandle(AddressOf Me.DefaultCloseCallback)
        Else
            m_callback = CloseCallback
        End If

        Err.Clear()

        hFtp = InternetConnect(hInet, m_ip, m_port, m_user, m_password, _
            INTERNET_SERVICE_FTP, m_flags, 0)

        If Not isFtpOpen Then
            Throw New WindowsException()
        End If

    End Sub
    ''' <summary>
    ''' Opens the ftp connection.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Open(ByVal HostIp As String, _
        ByVal Port As Integer, ByVal Username As String, _
        ByVal Password As String, ByVal Passive As Boolean)
        m_ip = HostIp
        m_port = Port
        m_user = Username
        m_password = Password
        ' Assigns through the property, not the parameter of the same name, so m_flags is updated
        ' before Open connects.
        Me.Passive = Passive
        Open()
    End Sub
    ''' <summary>
    ''' Opens the ftp connection using an existing connection.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Open(ByVal Connection As IntPtr, ByVal HostIp As String, _
        ByVal Port As Integer, ByVal Username As String, _
        ByVal Password As String, ByVal Passive As Boolean, Optional ByVal CloseCallback As CloseHandle = Nothing)
        m_ip = HostIp
        m_port = Port
        m_user = Username
        m_password = Password
        Me.Passive = Passive
        ' Delegates to the adopting overload after storing the settings, so the connection uses
        ' the values just assigned.
        Open(Connection, CloseCallback)
    End Sub

    ''' <summary>
    ''' Closes the ftp connection.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Close()
        ' Each release sits in its own Try so a failure on the connection handle does not stop the
        ' internet handle from being released and both fields from being reset.
        Try
            InternetCloseHandle(hFtp)
        Catch ex As Exception
        End Try
        hFtp = IntPtr.Zero
        Try
            ' Runs even when hInet is already zero; the callback receives whatever the field
            ' holds.
            m_callback.Invoke(hInet)
        Catch ex As Exception

        End Try
        hInet = IntPtr.Zero
        ' Clearing the folder also ends the folder mode, so after Close isOpen is False in either
        ' mode.
        m_storage = String.Empty
    End Sub
    ''' <summary>
    ''' Default release routine; Open() and Open(Connection) install it when no other callback is
    ''' given.
    ''' </summary>
    Public Sub DefaultCloseCallback(ByVal h As IntPtr)
        InternetCloseHandle(h)
    End Sub

    ''' <summary>
    ''' Gets the current directory on the remote system.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CWD() As String
        Get
            ' A closed component yields an empty string instead of an exception.
            If Not isOpen Then Return String.Empty
            CheckOpen("Get CDW")
            If IsStorageOpen Then
                ' Drops the trailing slash kept in m_dir so "/data/" reads back as "/data", while
                ' the root "/" is returned unchanged.
                If m_dir.Length > 1 AndAlso m_dir.EndsWith("/") Then
                    Return m_dir.Substring(0, m_dir.Length - 1)
                End If
                Return m_dir
            End If
            Dim dir As String = String.Empty
            ' In FTP mode the server's current directory is asked for each time, and a failed call
            ' throws.
            If FtpGetCurrentDirectory(hFtp, dir) Then
                Return dir
            End If
            Throw New WindowsException()
        End Get
        Set(ByVal value As String)
            If Not isOpen Then Exit Property
            CheckOpen("Set CDW")
            If IsStorageOpen Then
                ' Stored with a leading and a trailing slash so MakeCardPath can join it to the
                ' storage root and append a file name directly. For example, "data" becomes
                ' "/data/". The value replaces m_dir rather than being resolved against it, and the
                ' folder is not checked for existence.
                If Not (value.StartsWith("/") OrElse value.StartsWith("\")) Then value = "/" & value
                If value.EndsWith("/") Then
                    m_dir = value
                Else
                    m_dir = value + "/"
                End If
            ElseIf Not FtpSetCurrentDirectory(hFtp, value) Then
                Throw New WindowsException()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Absolute paths are joined to the storage root, and relative ones to the root plus m_dir;
    ''' forward slashes are then turned into backslashes. For example, root "\Card", m_dir "/data/"
    ''' and "x.txt" give "\Card/data/x.txt", then "\Card\data\x.txt".
    ''' </summary>
    Private Function MakeCardPath(ByVal p As String) As String
        If p.StartsWith("\") OrElse p.StartsWith("/") Then
            p = m_storage & p
        Else
            p = m_storage & m_dir & p
        End If
        Return p.Replace("/"c, "\"c)
    End Function
    ''' <summary>
    ''' Rewrites the array in place to bare file names and returns that same array, so folder-mode
    ''' listings hold names rather than full local paths.
    ''' </summary>
    Private Function TrimPath(ByVal s() As String) As String()
        Dim i As Integer
        For i = 0 To s.Length - 1
            s(i) = System.IO.Path.GetFileName(s(i))
        Next
        Return s
    End Function
    ''' <summary>
    ''' Gets files in a folder.
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    ''' <remarks> Overloading to suport standard System.IO.Directory calls</remarks>
    Public Function GetFiles(ByVal path As String) As String()
        CheckOpen("GetFiles")
        If IsStorageOpen Then
            ' Trimming gives bare names, the same form FIND_DATA.FileName yields in FTP mode.
            Return TrimPath(System.IO.Directory.GetFiles(MakeCardPath(path)))
        End If
        Return GetFilesOrDirectories(PathCombine(path, "*"), True)
    End Function
    Public Function GetFiles(ByVal path As String, ByVal pattern As String) As String()
        CheckOpen("GetFiles")
        If IsStorageOpen Then
            Return TrimPath(System.IO.Directory.GetFiles(MakeCardPath(path), pattern))
        End If
        Return GetFilesOrDirectories(PathCombine(path, pattern), True)
    End Function
    Public Function FileExists(ByVal path As String) As Boolean
        CheckOpen("FileExists")
        If IsStorageOpen Then
            Return System.IO.File.Exists(MakeCardPath(path))
        End If
        ' The path is itself the search pattern, so the result is True when at least one
        ' non-directory entry matches it, wildcards included.
        Return GetFilesOrDirectories(path, True).Length > 0
    End Function
    Public Function GetDirectories(ByVal path As String) As String()
        CheckOpen("GetDirectories")
        If IsStorageOpen Then
            Return TrimPath(System.IO.Directory.GetDirectories(MakeCardPath(path)))
        End If
        Return GetFilesOrDirectories(PathCombine(path, "*"), False)
    End Function
    Public Function GetDirectories(ByVal path As String, ByVal pattern As String) As String()
        CheckOpen("GetDirectories")
        If IsStorageOpen Then
            Return TrimPath(System.IO.Directory.GetDirectories(MakeCardPath(path), pattern))
        End If
        Return GetFilesOrDirectories(PathCombine(path, pattern), False)
    End Function
    Public Function DirectoryExists(ByVal path As String) As Boolean
        CheckOpen("DirectoryExists")
        If IsStorageOpen Then
            Return System.IO.Directory.Exists(MakeCardPath(path))
        End If
        ' Lists the directories matching the path followed by "*", then looks for an exact,
        ' case-sensitive match on the last name part. For example, "/data" searches "/data*" and
        ' succeeds only if "data" is among the names.
        Dim s() As String = GetFilesOrDirectories(path & "*", False)
        Return Array.IndexOf(s, System.IO.Path.GetFileName(path), 0, s.Length) > -1
    End Function
    ''' <summary>
    ''' Shared listing routine for the FTP mode: isfile True collects entries that are not
    ''' directories, and False collects directories. A failed first search yields an empty array
    ''' rather than an error.
    ''' </summary>
    Private Function GetFilesOrDirectories(ByVal srch As String, ByVal isfile As Boolean) As String()
        Dim count As Integer, FindFile As IntPtr
        Dim FindFileData As New FIND_DATA
        Dim names() As String = {}
        ' The same 512-byte buffer receives every entry in turn, and its fields are read before
        ' the next call overwrites it.
        FindFile = FtpFindFirstFile(hFtp, srch, FindFileData.Data, 0, 0)
        If Not FindFile.Equals(IntPtr.Zero) Then
            Do
                If FindFileData.IsDirectory <> isfile Then
                    ' The array grows by one slot for each kept entry, so the names keep the order
                    ' the server returned them in.
                    ReDim Preserve names(count)
                    names(count) = FindFileData.FileName
                    count = count + 1
                End If
            Loop Until Not InternetFindNextFile(FindFile, FindFileData.Data)
            ' The search handle is released only when one was opened; it is never stored in a
            ' field.
            InternetCloseHandle(FindFile)
        End If

        Return names
    End Function
    ''' <summary>
    ''' Puts a file on the remote system.
    ''' </summary>
    ''' <param name="src"></param>
    ''' <param name="des"></param>
    ''' <param name="FtpTransferType"></param>
    ''' <remarks></remarks>
    Public Sub PutFile(ByVal src As String, _
        ByVal des As String, _
        Optional ByVal FtpTransferType As FtpTranferTypes = FtpTranferTypes.ASCII)
        CheckOpen("PutFile")
        If IsStorageOpen Then
            ' In the folder mode the upload is a local copy that overwrites an existing
            ' destination.
            System.IO.File.Copy(src, Me.MakeCardPath(des), True)
            Exit Sub
        End If
        Err.Clear()
        ' The transfer type and the no-cache flag are combined by OR. For example, BINARY is 2, so
        ' the flags become &H4000002.
        If Not FtpPutFile(hFtp, src, des, CInt(FtpTransferType) Or INTERNET_FLAG_DONT_CACHE, 0) Then

            Throw New WindowsException()
        End If
    End Sub
    ''' <summary>
    ''' Gets a file from the remote system.
    ''' </summary>
    ''' <param name="src"></param>
    ''' <param name="des"></param>
    ''' <param name="FtpTransferType"></param>
    ''' <remarks></remarks>
    Public Sub GetFile(ByVal src As String, _
        ByVal des As String, _
        Optional ByVal FtpTransferType As FtpTranferTypes = FtpTranferTypes.ASCII)
        CheckOpen("GetFile")
        If IsStorageOpen Then
            ' In the folder mode the download is a local copy from the storage path to des,
            ' overwriting des if it exists.
            System.IO.File.Copy(Me.MakeCardPath(src), des, True)
            Exit Sub
        End If
        Err.Clear()
        ' fFailIfExists is False, so an existing local file is overwritten; the new file gets
        ' normal attributes, and only the transfer type is sent as flags.
        If Not FtpGetFile(hFtp, _
                               src, des, False, _
                               FILE_ATTRIBUTE_NORMAL, CInt(FtpTransferType), 0) Then

            Throw New WindowsException()
        End If
    End Sub
    ''' <summary>
    ''' Deletes a file from the remote system.
    ''' </summary>
    ''' <param name="file"></param>
    ''' <remarks></remarks>
    Public Sub DeleteFile(ByVal file As String)
        CheckOpen("DeleteFile")
        If IsStorageOpen Then
            ' In the folder mode the file is removed from the path built by MakeCardPath.
            System.IO.File.Delete(Me.MakeCardPath(file))
            Exit Sub
        End If
        If Not FtpDeleteFile(hFtp, file) Then

            Throw New WindowsException()
        End If
    End Sub
    ''' <summary>
    ''' Creates one directory level on the server and throws if the server refuses.
    ''' </summary>
    Private Sub MakeDirectory(ByVal path As String)
        CheckOpen("MakeDirectory")
        If Not FtpCreateDirectory(hFtp, path) Then
            Throw New WindowsException()
        End If
    End Sub
    ''' <summary>
    ''' Creates missing parent directories first by recursing on GetDirectoryName; it stops at an
    ''' existing directory or a path of one character or less, such as the root. Creation errors are
    ''' swallowed, so a level that cannot be made leaves no trace here.
    ''' </summary>
    Private Sub FtpMkDir(ByVal path As String)
        If DirectoryExists(path) Then Exit Sub
        If path.Length <= 1 Then Exit Sub
        FtpMkDir(System.IO.Path.GetDirectoryName(path))
        Try
            MakeDirectory(path)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The local counterpart of FtpMkDir, working on the full path from MakeCardPath with the same
    ''' stop rules and the same swallowed errors.
    ''' </summary>
    Private Sub StorageMkDir(ByVal path As String)
        If System.IO.Directory.Exists(path) Then Exit Sub
        If path.Length <= 1 Then Exit Sub
        StorageMkDir(System.IO.Path.GetDirectoryName(path))
        Try
            System.IO.Directory.CreateDirectory(path)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Creates a directory on the remote system.
    ''' </summary>
    ''' <param name="path"></param>
    ''' <remarks></remarks>
    Public Sub MkDir(ByVal path As String)
        ' No CheckOpen here: in FTP mode the guard runs inside DirectoryExists and MakeDirectory,
        ' and in the folder mode the path is built from whatever m_storage holds.
        If IsStorageOpen Then
            StorageMkDir(MakeCardPath(path))
        Else
            FtpMkDir(path)
        End If
    End Sub
    ''' <summary>
    ''' Deletes a directory on the remote system.
    ''' </summary>
    ''' <param name="path"></param>
    ''' <remarks></remarks>
    Public Sub RemoveDirectory(ByVal path As String)
        CheckOpen("RemoveDirectory")
        If IsStorageOpen Then
            ' Directory.Delete without the recursive flag removes only an empty folder and throws
            ' otherwise.
            System.IO.Directory.Delete(MakeCardPath(path))
        ElseIf Not FtpRemoveDirectory(hFtp, path) Then

            Throw New WindowsException()
        End If
    End Sub
    ''' <summary>
    ''' Close runs only on an explicit Dispose, after the base class has disposed.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        ' Always call the base dispose class.
        MyBase.Dispose(disposing)

        ' If this call comes from Dispose Then dispose all managed resources.
        If disposing Then
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Thrown by CheckOpen; the message names the member that was called while the component was
    ''' closed.
    ''' </summary>
    Public Class FtpClosedException
        Inherits System.Exception
        Private Fname As String = "This Member"
        Public Sub New(ByVal FunctionName As String)
            Fname = FunctionName
        End Sub
        Public Overrides ReadOnly Property Message() As String
            Get
                Return "You Must Open Ftp Before Accessing " & Fname
            End Get
        End Property

    End Class
    Public Shared Function PathCombine(ByVal p1 As String, ByVal p2 As String) As String
        If p1.EndsWith("/") Then
            Return p1 & p2
        Else
            Return p1 & "/" & p2
        End If
    End Function
    ''' <summary>
    ''' Wraps the raw buffer that the find calls fill, and each property decodes one field from a
    ''' fixed byte offset, following the WIN32_FIND_DATA layout.
    ''' </summary>
    Public Class FIND_DATA

        ''' <summary>
        ''' 512 bytes leaves room for either layout: the A form ends at 318, and the W form is read
        ''' up to 296.
        ''' </summary>
        Public Data(511) As Byte

#Region "Properties"
        Public ReadOnly Property FileAttributes() As Integer
            Get
                ' The attribute bits come first, at bytes 0 to 3.
                Return BitConverter.ToInt32(Data, 0)
            End Get
        End Property
        Public ReadOnly Property IsDirectory() As Boolean
            Get
                Return (FileAttributes And FILE_ATTRIBUTE_DIRECTORY) <> 0
            End Get
        End Property
        ''' <summary>
        ''' The three FILETIME values are 8 bytes each, at offsets 4, 12 and 20, and are converted
        ''' from file-time ticks.
        ''' </summary>
        Public ReadOnly Property CreateTime() As Date
            Get
                Return Date.FromFileTime(BitConverter.ToInt64(Data, 4))
            End Get
        End Property
        Public ReadOnly Property LastAccessTime() As Date
            Get
                Return Date.FromFileTime(BitConverter.ToInt64(Data, 12))
            End Get
        End Property
        Public ReadOnly Property LastWriteTime() As Date
            Get
                Return Date.FromFileTime(BitConverter.ToInt64(Data, 20))
            End Get
        End Property
        Public ReadOnly Property FileSize() As Long
            Get
                ' The high 32 bits sit at 28 and the low 32 bits at 32, read unsigned. For
                ' example, high 1 and low 16 give 4294967296 + 16 = 4294967312.
                Return (CLng(BitConverter.ToUInt32(Data, 28)) << 32) + _
                    BitConverter.ToUInt32(Data, 32)
            End Get
        End Property
        Public ReadOnly Property FileSizeString() As String
            Get
                Dim f As Long = FileSize
                ' Below 1024 the size is shown in bytes, below 1048576 in KB, and otherwise in MB,
                ' with two decimals. For example, 1536 gives "1.50 KB" and 1048576 gives "1.00
                ' MB".
                If f < 1024 Then
                    Return FileSize & " B"
                ElseIf f < 1048576 Then
                    Return Format(FileSize / 1024, "0.00") & " KB"
                Else
                    Return Format(FileSize / 1048576, "0.00") & " MB"
                End If
            End Get
        End Property
        Public ReadOnly Property dwReserved0() As Integer
            Get
                ' Reads the 4 bytes at 36 in both layouts.
                Return BitConverter.ToInt32(Data, 36)
            End Get
        End Property
        Public ReadOnly Property dwReserved1() As Integer
            Get
                ' Only the A layout has this field at 40.
                If Not IsW Then
                    Return BitConverter.ToInt32(Data, 40)
                End If
                ' Nothing as an Integer returns 0 when IsW is true, where the name starts at 40.
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property FileName() As String
            Get
                If IsW Then
                    ' The W name occupies 256 bytes from 40, which is 128 UTF-16 characters, and
                    ' the text is cut at the first null.
                    Return System.Text.Encoding.Unicode.GetString(Data, 40, 256).Split(New Char() {ChrW(0)})(0)
                Else
                    ' The A name occupies 260 bytes from 44, one byte per character, and is cut at
                    ' the first null.
                    Return System.Text.Encoding.ASCII.GetString(Data, 44, 260).Split(New Char() {ChrW(0)})(0)
                End If
            End Get
        End Property
        Public ReadOnly Property AlternateFileName() As String
            Get
                If IsW Then
                    Return String.Empty
                Else
                    ' The short name follows the A name at 44 + 260 = 304 and is 14 bytes long;
                    ' the W layout read here has no short name, so an empty string is returned.
                    Return System.Text.Encoding.ASCII.GetString(Data, 304, 14).Split(New Char() {ChrW(0)})(0)
                End If
            End Get
        End Property
#End Region

    End Class
End Class
