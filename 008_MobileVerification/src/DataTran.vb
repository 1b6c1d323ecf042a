''' <summary>
''' Transfer types as the main screen names them; the values are Base.TranType's.
''' </summary>
Public Class DataTran
    Public Enum TranType
        ''' <summary>Local folders (ActiveSync).</summary>
        [IN] = 0
        ''' <summary>FTP.</summary>
        IO = 1
        ''' <summary>S3.</summary>
        OUT = 2
    End Enum
End Class
