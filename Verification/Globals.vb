Namespace Verification

    ''' <summary>What the program's Sub Main sets, and VMain, which runs the program.</summary>
    Public Module Globals
        ''' <summary>The folder of the program.</summary>
        Public AppPath As String
        ''' <summary>The part: purchase orders, sales orders or invoices.</summary>
        Public base As QBAccountBase.QBBaseClass
        Public Version As String

        ''' <summary>
        ''' Opens the QuickBooks session, fills the company facts and the item, unit and discount
        ''' lists, and runs the main window until it closes.
        ''' </summary>
        Public Sub VMain()
            Application.EnableVisualStyles()
            Dim qbd As New QBData
            If Not base.OpenCompany(qbd) Then Exit Sub
            Try
                Application.Run(New MainWindow(base, qbd))
            Finally
                base.CloseCompany()
            End Try
        End Sub
    End Module

End Namespace
