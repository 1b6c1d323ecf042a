Partial Class MForm
    ''' <summary>
    ''' Hot keys n = 1, 2, 3 stand for the first menu items after "Keys".
    ''' </summary>
    Public Enum HotKey
        Add = 1
        Remove = 2
        Done = 3
    End Enum
End Class
