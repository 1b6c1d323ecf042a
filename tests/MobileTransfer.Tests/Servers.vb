Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' A local FTP server (python3 -m pyftpdlib) on 127.0.0.1 and a free port, serving a temporary
''' folder with one writable account.
''' </summary>
Public NotInheritable Class FtpServer
    Implements IDisposable

    Public Const User As String = "handheld"
    Public Const Pass As String = "ftp-secret"
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "ftp-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Port As Integer
    Private ReadOnly proc As Process

    Public Sub New()
        Directory.CreateDirectory(Root)
        ' A free port that the settings screen's port box (0 to 9999) can hold.
        Dim rnd As New Random
        Do
            Port = rnd.Next(2000, 10000)
            Try
                Dim l As New TcpListener(IPAddress.Loopback, Port)
                l.Start()
                l.Stop()
                Exit Do
            Catch ex As SocketException
            End Try
        Loop
        Dim py As String = If(File.Exists("/usr/bin/python3"), "/usr/bin/python3", "python3")
        Dim psi As New ProcessStartInfo(py, String.Format("-m pyftpdlib -i 127.0.0.1 -p {0} -d ""{1}"" -w -u {2} -P {3}", Port, Root, User, Pass))
        psi.UseShellExecute = False
        psi.RedirectStandardError = True
        psi.RedirectStandardOutput = True
        proc = Process.Start(psi)
        proc.BeginErrorReadLine()
        proc.BeginOutputReadLine()
        For i As Integer = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", Port)
                    Return
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New InvalidOperationException("the FTP server did not start")
    End Sub

    ''' <summary>A file or folder on the server, by its path from the server's root.</summary>
    Public Function Item(ByVal remote As String) As String
        Return Path.Combine(Root, remote.Replace("/"c, Path.DirectorySeparatorChar))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            proc.Kill()
            proc.WaitForExit()
        Catch
        End Try
        Directory.Delete(Root, True)
    End Sub
End Class

''' <summary>
''' A folder S3 store for the LitS3CF20 stand-in (LITS3_ROOT): the program's bucket, and users.txt
''' with one account.
''' </summary>
Public NotInheritable Class S3Store
    Implements IDisposable

    Public Const User As String = "office7"
    Public Const Pass As String = "s3-secret"
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "s3-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Root, Base.This.S3Bucket))
        File.WriteAllText(Path.Combine(Root, "users.txt"), String.Join(vbTab, User, Pass, "AKOFFICE7", "secret-key-7") & vbLf)
        Environment.SetEnvironmentVariable("LITS3_ROOT", Root)
    End Sub

    ''' <summary>The file that holds an object of the program's bucket, by its key.</summary>
    Public Function Item(ByVal key As String) As String
        Return Path.Combine(Root, Base.This.S3Bucket, key.Replace("/"c, Path.DirectorySeparatorChar))
    End Function

    Public Sub Put(ByVal key As String, ByVal content As String)
        Directory.CreateDirectory(Path.GetDirectoryName(Item(key)))
        File.WriteAllText(Item(key), content)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("LITS3_ROOT", Nothing)
        Directory.Delete(Root, True)
    End Sub
End Class
