''' <summary>
''' Guards against a second copy by creating an owned, named mutex through Coredll.
''' IsInstanceRunning returns True when the last Win32 error is 183, meaning the name already
''' exists, and CloseProgram releases any mutex created.
''' </summary>
Module SingleInstance

    Private Declare Function CreateMutex Lib "Coredll" Alias "CreateMutexW" (ByVal lpMutexAttributes As IntPtr, ByVal bInitialOwner As Boolean, ByVal lpName As String) As IntPtr
    Private Declare Function ReleaseMutex Lib "Coredll" (ByVal hMutex As IntPtr) As Boolean

    Private hMutex As IntPtr = IntPtr.Zero

    Public Function IsInstanceRunning(ByVal AppName As String) As Boolean
        hMutex = CreateMutex(IntPtr.Zero, True, AppName)
        Return Runtime.InteropServices.Marshal.GetLastWin32Error = 183
    End Function

    Public Sub CloseProgram()
        If Not (hMutex.Equals(IntPtr.Zero)) Then
            ReleaseMutex(hMutex)
        End If
    End Sub

End Module
