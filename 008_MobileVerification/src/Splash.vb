''' <summary>
''' Shows the application name and version from Base.This; each Next call appends a dot to the
''' loading label and repaints at once.
''' </summary>
Public Class Splash

#Region " General "

#Region " Start "

#Region " Strings "

    Public Sub SetStrings()

        LblTitle.Text = Base.This.AppName
        LblVersion.Text = Base.This.Version

        Me.Refresh()

    End Sub

#End Region

#End Region

#Region " Next "

    Public Sub [Next]()

        Me.LblLoading.Text &= " ."
        Me.Refresh()

    End Sub

#End Region

#End Region

End Class
