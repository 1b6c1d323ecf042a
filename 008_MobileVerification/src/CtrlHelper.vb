''' <summary>
''' Measures of the standard controls.
''' </summary>
Public Class CtrlHelper
    Public Shared Function GetVScrollWidth() As Integer
        Return SystemInformation.VerticalScrollBarWidth
    End Function
End Class
