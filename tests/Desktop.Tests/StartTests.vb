Imports Verification
Imports Purchase_Order_Verification

''' <summary>The start: Sub Main's globals, then VMain on the company file.</summary>
Public Class StartTests

    <Fact>
    Public Sub VMainOpensTheCompanyAndRunsTheMainWindow()
        WriteCompany(SampleCompany())
        Globals.AppPath = AppDomain.CurrentDomain.BaseDirectory
        Globals.base = New QBPurchaseOrder
        Globals.Version = "1.2.3.4"
        Using d As New Dialogs(closeMain:=True)
            Globals.VMain()
            Assert.Equal({"main window: " & Globals.base.ProgramName & " 1.2.3.4"}, d.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub ACompanyFileWithoutHostFactsStopsTheStart()
        Dim company As XElement = SampleCompany()
        company.<HostRet>.Remove()
        WriteCompany(company)
        Globals.base = New QBPurchaseOrder
        Using d As New Dialogs(closeMain:=True)
            Globals.VMain()
            Assert.Equal({Globals.base.ProgramName & ": Error Reading the Company File:" & vbCrLf & "The company file has no HostRet."}, d.Seen)
        End Using
    End Sub
End Class
