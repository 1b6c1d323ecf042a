''' <summary>
''' Memory stream converting through the default encoding: built from a string, it is rewound for
''' reading; built empty, Close raises Save with all written bytes decoded to a string before
''' closing.
''' </summary>
Public Class StringStream
    Inherits System.IO.MemoryStream

    Public Event Save(ByVal s As String)

    Private dowrite As Boolean
    Sub New(ByVal data As String)
        MyBase.New()
        Dim b() As Byte = System.Text.Encoding.Default.GetBytes(data)
        Me.Write(b, 0, b.Length)
        Me.Seek(0, IO.SeekOrigin.Begin)
        Me.dowrite = False
    End Sub
    Sub New()
        MyBase.New()
        Me.dowrite = True
    End Sub
    Public Overrides Sub Close()

        If Me.dowrite Then
            Dim b() As Byte = Me.ToArray
            RaiseEvent Save(System.Text.Encoding.Default.GetString(b, 0, b.Length))
        End If

        MyBase.Close()

    End Sub

End Class
