' Quits if a same-named process is already running; otherwise it sets shared globals and hands
' control to VMain.
Imports Verification.Globals

Module StartupModule

    <STAThread>
    Public Sub Main()
        ' The count includes this process, so above one means another copy is running.
        If System.Diagnostics.Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then
            'already running
            End
        End If

        AppPath = Application.StartupPath
        base = New QBInvoice
        Version = Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        VMain()
    End Sub

End Module
