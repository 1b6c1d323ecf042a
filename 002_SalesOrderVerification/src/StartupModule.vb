' Starts the program: quits if another copy is running, fills the shared Globals, then calls
' VMain.
Imports Verification
Imports System.Reflection


Module StartupModule

    <STAThread>
    Public Sub Main()

        ' The count includes this process, so anything above one means another copy is already
        ' running.
        If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then
            End
        End If

        Globals.AppPath = Application.StartupPath
        Globals.base = New QBSalesOrder()
        Globals.Version = Assembly.GetExecutingAssembly.GetName().Version.ToString

        Globals.VMain()
    End Sub


End Module
