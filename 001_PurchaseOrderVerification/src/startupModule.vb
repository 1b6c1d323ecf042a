''' <summary>
''' Starts the application: it quits if another process already has this name, otherwise fills the
''' shared Globals and hands control to VMain.
''' </summary>
Module StartupModule

    Sub Main()
        If Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName).Length > 1 Then 'Means some other process running with same name
            End
        End If
        Verification.Globals.AppPath = Application.StartupPath
        Verification.Globals.base = New QBPurchaseOrder
        Verification.Globals.Version = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        ' Called last, once all the globals above are assigned.
        Verification.Globals.VMain()
    End Sub

End Module
