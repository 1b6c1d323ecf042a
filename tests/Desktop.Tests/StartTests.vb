Imports Verification
Imports Purchase_Order_Verification

''' <summary>The start: Sub Main's globals, then VMain on the company file.</summary>
Public Class StartTests

    <Fact>
    Public Sub VMainOpensTheCompanyAndRunsTheMainWindow()
        ' VMain reads the company file, so the file is written before the start.
        WriteCompany(SampleCompany())
        ' These are the globals that Sub Main would set. The version set here must reappear in
        ' what the main window shows.
        Globals.AppPath = AppDomain.CurrentDomain.BaseDirectory
        Globals.base = New QBPurchaseOrder
        Globals.Version = "1.2.3.4"
        ' Dialogs collects each window and message shown during VMain into Seen.
        Using d As New Dialogs(closeMain:=True)
            Globals.VMain()
            Assert.Equal({"main window: " & Globals.base.ProgramName & " 1.2.3.4"}, d.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub ACompanyFileWithoutHostFactsStopsTheStart()
        Dim company As XElement = SampleCompany()
        ' Without HostRet the company file cannot be read, so VMain reports an error instead of
        ' showing the main window.
        company.<HostRet>.Remove()
        WriteCompany(company)
        Globals.base = New QBPurchaseOrder
        Using d As New Dialogs(closeMain:=True)
            Globals.VMain()
            Assert.StartsWith(Globals.base.ProgramName & ": Error Reading the Company File:", d.Seen.Single)
        End Using
    End Sub

    ''' <summary>Started through the copy of mono named like the program, a second copy ends at once.</summary>
    <Fact>
    Public Sub ASecondCopyExitsAtOnce()
        WriteCompany(SampleCompany())
        Dim bin As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "001_PurchaseOrderVerification", "src", "bin", "Debug", "net48"))
        ' Runs the file named like the program, with the exe's path as its argument.
        ' UseShellExecute is off so the Process object is kept for later checks.
        Dim start As New ProcessStartInfo(Path.Combine(bin, "PurchaseOrderVerification"), """" & Path.Combine(bin, "PurchaseOrderVerification.exe") & """") With {.UseShellExecute = False}
        Dim first As Process = Process.Start(start)
        Try
            ' Gives the first copy time to start before the second one launches.
            Threading.Thread.Sleep(4000)
            Assert.False(first.HasExited)
            Using second As Process = Process.Start(start)
                ' The second copy must end within 20 seconds with exit code 0, while the first
                ' keeps running.
                Assert.True(second.WaitForExit(20000))
                Assert.Equal(0, second.ExitCode)
            End Using
            Assert.False(first.HasExited)
        Finally
            ' Kills the first copy if it is still running, so no process outlives the test.
            If Not first.HasExited Then first.Kill()
            first.Dispose()
        End Try
    End Sub
End Class
