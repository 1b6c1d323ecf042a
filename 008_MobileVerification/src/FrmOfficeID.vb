' Reads this scanner's office name from S3 and keeps it as a local setting. Init shows the serial
' number and the last saved name. GoS3 loads credentials through the Credentials events, which
' read from and write back to Base.S3Cred through StringStream objects. It then fetches the
' device's info object and keeps the object's first line.
Imports System
Imports System.IO
Imports System.Xml.Serialization
Imports ScannerBase
Imports LitS3CF20

Public Class FrmOfficeID

    ''' <summary>
    ''' Declared WithEvents so GetFileStream and PromptUserPwd below are handled while TryLoad runs.
    ''' </summary>
    Private WithEvents cred As S3.Credentials
    Private WithEvents sstream As StringStream

    Dim srv As S3.S3Service


    Public Overrides Sub Init(ByVal param As Object)
        MyBase.Init(param)

        Label2.Text = Base.Scanner.SerialNumber
        Label4.Text = Base.GetSetting("OfficeName", "Device Unknown")

    End Sub

    Private Sub BtUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtUpdate.Click
        GoS3()
    End Sub

    Private Sub GoS3()
        Dim name As String = String.Empty


        ' The panel is disabled during the network call and re-enabled at the end whether or not
        ' the call succeeded.
        Panel3.Enabled = False

        cred = New S3.Credentials()
        cred.TryLoad()
        If cred.IsLoaded = True Then
            srv = New S3.S3Service()

            srv.AccessKeyID = cred.AccessKeyID
            srv.SecretAccessKey = cred.SecretAccessKey

            Try
                ' The key is user/serial/deviceinfo.txt and only the text before the first CRLF is
                ' kept; any failure leaves name empty, so the saved name and label stay unchanged.
                name = Split(srv.GetObjectString(Base.This.S3Bucket, Ftp.PathCombine(cred.User, Ftp.PathCombine(Base.Scanner.SerialNumber, "deviceinfo.txt"))), vbCrLf)(0)
            Catch ex As Exception

            End Try

            If Not String.IsNullOrEmpty(name) Then
                Base.SaveSetting("OfficeName", name)
                Label4.Text = name
            End If

        End If


        srv = Nothing

        ' Releases a write stream opened during TryLoad, if any; close errors are ignored so the
        ' panel is still re-enabled.
        If sstream IsNot Nothing Then
            Try
                sstream.Close()
            Catch ex As Exception

            End Try
            sstream = Nothing
        End If

        Panel3.Enabled = True
    End Sub
    Private Sub cred_GetFileStream(ByVal sender As Object, ByVal e As LitS3CF20.S3.GetFileStreamEventArgs) Handles cred.GetFileStream
        If e.IsRead = True Then
            ' Reads are served from the cached credential text, while writes go to a fresh
            ' StringStream held in sstream so its Save event can persist the result.
            e.FileStream = New StringStream(Base.S3Cred)
        Else
            sstream = New StringStream()

            e.FileStream = sstream
        End If

        e.Handled = True
    End Sub

    Private Sub cred_PromptUserPwd(ByVal sender As Object, ByVal e As LitS3CF20.S3.PromptUserPwdEventArgs) Handles cred.PromptUserPwd
        e.User = Base.FTPUser
        e.Pwd = Base.FTPPass


        e.Handled = True
        ' Store is set so the credentials built from the FTP user and password can be written
        ' back.
        e.Store = True
    End Sub

    Private Sub sstream_Save(ByVal s As String) Handles sstream.Save
        ' The reported text is both cached and saved, so the next TryLoad reads it through
        ' Base.S3Cred.
        Base.S3Cred = s
        Base.SaveSetting("S3Cred", s)
    End Sub

    Private Sub BtClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtClose.Click
        Close(FormsType.Main, Nothing)
    End Sub

 
    Private Sub BtClose_MoveDown(ByVal sender As Object) Handles BtClose.MoveRight, BtClose.MoveLeft, BtClose.MoveDown, BtClose.MoveDown
        BtUpdate.Focus()
    End Sub

    ''' <summary>
    ''' Any arrow key on either button moves focus to the other, so the two buttons form a loop.
    ''' </summary>
    Private Sub BtUpdate_MoveDown(ByVal sender As Object) Handles BtUpdate.MoveRight, BtUpdate.MoveLeft, BtUpdate.MoveDown, BtUpdate.MoveDown
        BtClose.Focus()
    End Sub
End Class
