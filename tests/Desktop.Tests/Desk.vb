Imports QBAccountBase
Imports Verification

''' <summary>
''' What the tests share: a company file written for the test (QBFC_COMPANY_FILE points at it), a
''' part opened on it as VMain opens it, and a watcher that answers the dialogs the program shows.
''' </summary>
Public Module Desk

    ''' <summary>A company with purchase orders, a sales order and an invoice.</summary>
    Public Function SampleCompany() As XElement
        ' Builds the sample company and saves it through WriteCompany to a new temporary file,
        ' which the QBFC_COMPANY_FILE environment variable names. Open then sets the process-wide
        ' Globals.AppPath and Globals.base, lets the part open that company and shows its main
        ' window. Close shuts whatever Globals.base holds, so each Open needs its own Close,
        ' usually in a Finally. EditCompany rewrites the same file during a test, and Setting
        ' keeps a program setting only until it is disposed. Dialogs polls the open forms on a
        ' timer, records the dialogs a test would otherwise block on and closes them.
        Return _
        <QBCompany>
            <HostRet><ProductName>QuickBooks</ProductName><Country>US</Country>
                <SupportedQBXMLVersion>1.0</SupportedQBXMLVersion><SupportedQBXMLVersion>10.0</SupportedQBXMLVersion><SupportedQBXMLVersion>6.0</SupportedQBXMLVersion></HostRet>
            <UnitOfMeasureSetRet><ListID>U1</ListID><Name>Count</Name><BaseUnit><Name>Each</Name><Abbreviation>ea</Abbreviation></BaseUnit>
                <RelatedUnit><Name>Case</Name><Abbreviation>cs</Abbreviation><ConversionRatio>12</ConversionRatio></RelatedUnit></UnitOfMeasureSetRet>
            <ItemInventoryRet><ListID>I1</ListID><FullName>Widget</FullName><UnitOfMeasureSetRef><ListID>U1</ListID><FullName>Count</FullName></UnitOfMeasureSetRef>
                <DataExtRet><DataExtName>Serial</DataExtName><DataExtValue>Y</DataExtValue></DataExtRet>
                <DataExtRet><DataExtName>Bin</DataExtName><DataExtValue>A-1</DataExtValue></DataExtRet></ItemInventoryRet>
            <ItemInventoryRet><ListID>I2</ListID><FullName>Bolt</FullName></ItemInventoryRet>
            <ItemServiceRet><ListID>I3</ListID><FullName>Freight</FullName></ItemServiceRet>
            <ItemGroupRet><ListID>I4</ListID><FullName>Kit</FullName><UnitOfMeasureSetRef><ListID>U1</ListID><FullName>Count</FullName></UnitOfMeasureSetRef></ItemGroupRet>
            <ItemDiscountRet><ListID>I5</ListID><FullName>Discount</FullName></ItemDiscountRet>
            <AccountRet><ListID>A1</ListID><FullName>Accounts Receivable</FullName><AccountType>AccountsReceivable</AccountType><AccountNumber>1200</AccountNumber></AccountRet>
            <AccountRet><ListID>A2</ListID><FullName>Checking</FullName><AccountType>Bank</AccountType></AccountRet>
            <VendorRet><ListID>V1</ListID><FullName>Acme Supply</FullName></VendorRet>
            <CustomerRet><ListID>C1</ListID><FullName>Bob's Shop</FullName></CustomerRet>
            <PurchaseOrderRet><TxnID>PO-1</TxnID><TimeModified>2026-12-01T10:00:00</TimeModified><RefNumber>7</RefNumber>
                <VendorRef><ListID>V1</ListID><FullName>Acme Supply</FullName></VendorRef><ExpectedDate>2026-12-10</ExpectedDate>
                <VendorAddress><Addr1>Acme Supply</Addr1><Addr2>1 Main St</Addr2><City>Springfield</City><State>IL</State><PostalCode>62701</PostalCode></VendorAddress>
                <VendorMsg>Call before delivery</VendorMsg>
                <PurchaseOrderLineRet><TxnLineID>L1</TxnLineID><ItemRef><ListID>I1</ListID><FullName>Widget</FullName></ItemRef><Desc>Blue widget</Desc>
                    <Quantity>10</Quantity><UnitOfMeasure>Each</UnitOfMeasure><ReceivedQuantity>4</ReceivedQuantity><Amount>50</Amount></PurchaseOrderLineRet>
                <PurchaseOrderLineRet><TxnLineID>L2</TxnLineID><ItemRef><ListID>I3</ListID><FullName>Freight</FullName></ItemRef><Amount>9</Amount></PurchaseOrderLineRet>
            </PurchaseOrderRet>
            <PurchaseOrderRet><TxnID>PO-2</TxnID><TimeModified>2026-11-01T10:00:00</TimeModified><RefNumber>12</RefNumber>
                <VendorRef><ListID>V1</ListID><FullName>Acme Supply</FullName></VendorRef>
                <PurchaseOrderLineRet><TxnLineID>L3</TxnLineID><ItemRef><ListID>I2</ListID><FullName>Bolt</FullName></ItemRef><Quantity>100</Quantity></PurchaseOrderLineRet>
            </PurchaseOrderRet>
            <PurchaseOrderRet><TxnID>PO-3</TxnID><TimeModified>2026-10-01T10:00:00</TimeModified><RefNumber>30</RefNumber>
                <VendorRef><ListID>V1</ListID><FullName>Acme Supply</FullName></VendorRef>
                <PurchaseOrderLineGroupRet><TxnLineID>G1</TxnLineID><ItemGroupRef><ListID>I4</ListID><FullName>Kit</FullName></ItemGroupRef><Quantity>2</Quantity><UnitOfMeasure>Each</UnitOfMeasure>
                    <PurchaseOrderLineRet><TxnLineID>L4</TxnLineID><ItemRef><ListID>I2</ListID><FullName>Bolt</FullName></ItemRef><Quantity>8</Quantity></PurchaseOrderLineRet></PurchaseOrderLineGroupRet>
                <PurchaseOrderLineGroupRet><TxnLineID>G2</TxnLineID><ItemGroupRef><ListID>I4</ListID><FullName>Kit</FullName></ItemGroupRef><Quantity>3</Quantity><UnitOfMeasure>Each</UnitOfMeasure>
                    <PurchaseOrderLineRet><TxnLineID>L5</TxnLineID><ItemRef><ListID>I2</ListID><FullName>Bolt</FullName></ItemRef><Quantity>12</Quantity></PurchaseOrderLineRet></PurchaseOrderLineGroupRet>
            </PurchaseOrderRet>
            <SalesOrderRet><TxnID>SO-1</TxnID><TimeModified>2026-12-01T10:00:00</TimeModified><RefNumber>1001</RefNumber>
                <CustomerRef><ListID>C1</ListID><FullName>Bob's Shop</FullName></CustomerRef><ShipDate>2026-12-05</ShipDate><PONumber>P-77</PONumber>
                <BillAddress><Addr1>Bob's Shop</Addr1><City>Dayton</City><State>OH</State></BillAddress>
                <ShipAddress><Addr1>Bob's Warehouse</Addr1><City>Dayton</City></ShipAddress>
                <CustomerMsgRef><FullName>Thank you for your business</FullName></CustomerMsgRef>
                <SalesOrderLineRet><TxnLineID>S1</TxnLineID><ItemRef><ListID>I1</ListID><FullName>Widget</FullName></ItemRef><Desc>Blue widget</Desc>
                    <Quantity>5</Quantity><UnitOfMeasure>Each</UnitOfMeasure><Invoiced>1</Invoiced><Amount>25</Amount></SalesOrderLineRet>
                <SalesOrderLineGroupRet><TxnLineID>SG1</TxnLineID><ItemGroupRef><ListID>I4</ListID><FullName>Kit</FullName></ItemGroupRef><Quantity>24</Quantity><UnitOfMeasure>Case</UnitOfMeasure>
                    <SalesOrderLineRet><TxnLineID>S2</TxnLineID><ItemRef><ListID>I2</ListID><FullName>Bolt</FullName></ItemRef><Quantity>48</Quantity></SalesOrderLineRet></SalesOrderLineGroupRet>
                <SalesOrderLineGroupRet><TxnLineID>SG2</TxnLineID><ItemGroupRef><ListID>I4</ListID><FullName>Kit</FullName></ItemGroupRef><Quantity>12</Quantity><UnitOfMeasure>Case</UnitOfMeasure>
                    <SalesOrderLineRet><TxnLineID>S3</TxnLineID><ItemRef><ListID>I2</ListID><FullName>Bolt</FullName></ItemRef><Quantity>24</Quantity></SalesOrderLineRet></SalesOrderLineGroupRet>
            </SalesOrderRet>
            <InvoiceRet><TxnID>IN-1</TxnID><TimeModified>2026-12-01T10:00:00</TimeModified><RefNumber>5001</RefNumber>
                <CustomerRef><ListID>C1</ListID><FullName>Bob's Shop</FullName></CustomerRef><PONumber>P-78</PONumber>
                <InvoiceLineRet><TxnLineID>N1</TxnLineID><ItemRef><ListID>I2</ListID><FullName>Bolt</FullName></ItemRef><Quantity>3</Quantity></InvoiceLineRet>
            </InvoiceRet>
        </QBCompany>
    End Function

    ''' <summary>Writes the company into a new file and points QBFC_COMPANY_FILE at it.</summary>
    Public Function WriteCompany(ByVal company As XElement) As String
        ' The prefix plus a GUID in "N" form (32 hex digits, no hyphens) gives each call its own
        ' file, so no test reads a company another test wrote.
        Dim p As String = Path.Combine(Path.GetTempPath(), "desktop-tests-" & Guid.NewGuid.ToString("N") & ".xml")
        company.Save(p)
        ' The variable is set for the whole process, and EditCompany and HandheldTests.Company
        ' find the file through it, so the most recent WriteCompany wins.
        Environment.SetEnvironmentVariable("QBFC_COMPANY_FILE", p)
        Return p
    End Function

    ''' <summary>
    ''' Changes the company file as another program would; its time moves on by a second, so the
    ''' stand-in sees the change even within the file system's time step.
    ''' </summary>
    Public Sub EditCompany(ByVal edit As Action(Of XElement))
        Dim file As String = Environment.GetEnvironmentVariable("QBFC_COMPANY_FILE")
        ' The stamp is taken before the save, and the new stamp is exactly one second after it; a
        ' stamp of t becomes t + 1 s whatever time the save itself wrote, so the time always moves
        ' forward.
        Dim before As Date = IO.File.GetLastWriteTimeUtc(file)
        Dim x As XElement = XElement.Load(file)
        ' The edit changes the loaded tree in place; if it throws, nothing is saved and the file
        ' and its time stay as they were.
        edit(x)
        x.Save(file)
        IO.File.SetLastWriteTimeUtc(file, before.AddSeconds(1))
    End Sub

    ''' <summary>A new empty folder.</summary>
    Public Function NewFolder() As String
        Dim p As String = Path.Combine(Path.GetTempPath(), "desktop-tests-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(p)
        Return p
    End Function

    ''' <summary>Sets the part up as Sub Main and VMain do, on the company, and shows its main window.</summary>
    Public Function Open(ByVal part As QBBaseClass, Optional ByVal company As XElement = Nothing) As MainWindow
        ' The file and the variable must exist before OpenCompany runs; Nothing means a fresh
        ' SampleCompany, so tests that change the sample pass their own copy.
        WriteCompany(If(company, SampleCompany()))
        ' Each Open gets a new empty AppPath, so nothing an earlier test wrote under AppPath is
        ' seen.
        Globals.AppPath = NewFolder()
        ' Globals.base is what Close later shuts and disposes, so it has to be this same part.
        Globals.base = part
        Dim qbd As New QBData
        ' OpenCompany must report success before the window is built; the same QBData is then
        ' handed to the window.
        Assert.True(part.OpenCompany(qbd))
        Dim w As New MainWindow(part, qbd)
        w.Show()
        Return w
    End Function

    ''' <summary>
    ''' Closes the window first, then closes and disposes Globals.base rather than the window's
    ''' part, so it shuts whichever part the latest Open installed.
    ''' </summary>
    Public Sub Close(ByVal w As MainWindow)
        w.Close()
        Globals.base.CloseCompany()
        Globals.base.Dispose()
    End Sub

    ''' <summary>Keeps a setting of the part for the length of a test.</summary>
    Public Function Setting(ByVal part As QBBaseClass, ByVal section As String, ByVal key As String, ByVal value As String) As IDisposable
        ' Written with VB's SaveSetting under the part's ProgramName, where the part's own setting
        ' lookups under that name can find it.
        SaveSetting(part.ProgramName, section, key, value)
        ' Disposing deletes the key rather than restoring any earlier value, so after the Using
        ' block the key is absent.
        Return New Undo(Sub() DeleteSetting(part.ProgramName, section, key))
    End Function

    ''' <summary>
    ''' Runs its action once on each Dispose; Setting uses it so that a Using block bounds the life
    ''' of a setting.
    ''' </summary>
    Private Class Undo
        Implements IDisposable
        Private ReadOnly m_undo As Action
        Public Sub New(ByVal undo As Action)
            m_undo = undo
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            m_undo()
        End Sub
    End Class
End Module

''' <summary>
''' While it lives, closes each dialog (message box or print preview) and each main window that
''' Application.Run shows, and keeps what they said: "caption: message" or the preview's text.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    ''' <summary>
    ''' Entries appear in the order the forms are first handled; the list stays readable after
    ''' Dispose, which is why Post can return it from inside its Using block.
    ''' </summary>
    Public ReadOnly Seen As New List(Of String)
    ''' <summary>Fills in and closes the options dialog.</summary>
    Public Options As Action(Of OptionsDialog)
    ''' <summary>
    ''' A Windows Forms timer ticks on the UI message loop, and a modal dialog pumps that loop too,
    ''' so Tick runs while the code under test waits in a dialog.
    ''' </summary>
    Private WithEvents m_timer As New Timer With {.Interval = 50}
    Private ReadOnly m_closeMain As Boolean
    ''' <summary>
    ''' Holds the forms already handled; a form being closed can still be in OpenForms on the next
    ''' tick, and this keeps it from being recorded twice.
    ''' </summary>
    Private ReadOnly m_handled As New HashSet(Of Form)

    Public Sub New(Optional ByVal closeMain As Boolean = False)
        m_closeMain = closeMain
        m_timer.Start()
    End Sub

    ''' <summary>
    ''' On each tick, every form not yet handled is dealt with: previews, message boxes and (with
    ''' closeMain) main windows are recorded and closed. The account dialog is answered OK, the
    ''' options dialog goes to Options, and any other form is left open and checked again on the
    ''' next tick.
    ''' </summary>
    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_timer.Tick
        ' ToArray takes a snapshot, because closing a form changes Application.OpenForms and would
        ' break a live enumeration.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
            If m_handled.Contains(f) Then Continue For
            m_handled.Add(f)
            If TypeOf f Is PrintPreviewWindow Then
                Dim p As PrintPreviewWindow = CType(f, PrintPreviewWindow)
                ' Records the page-image count, then every line of every page joined by line
                ' feeds; a one-page pick list becomes "1 pages: " followed by its lines. This is
                ' why tests match multi-line text with vbLf.
                Seen.Add(p.PageImages.Count & " pages: " & String.Join(vbLf, p.Document.Pages.SelectMany(Function(l) l)))
            ElseIf f.GetType.Name = "MessageBoxForm" Then
                ' The message box form keeps its text in a non-public instance field, so
                ' reflection reads it; the caption comes from the form's Text.
                Dim text As Object = f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
                Seen.Add(f.Text & ": " & CStr(text))
            ElseIf TypeOf f Is AccountDialog Then
                Dim a As AccountDialog = CType(f, AccountDialog)
                Seen.Add("accounts: " & String.Join(", ", a.Accounts.Items.Cast(Of Object).Select(Function(o) o.ToString)))
                ' Setting DialogResult ends a modal form's ShowDialog, so Continue For skips the
                ' Close below; each account is listed by its ToString, such as "1200 Accounts
                ' Receivable".
                a.DialogResult = DialogResult.OK
                Continue For
            ElseIf TypeOf f Is OptionsDialog AndAlso Options IsNot Nothing Then
                ' The action is expected to press OK itself, as SetOptions does, so the form is
                ' not closed here; when Options is Nothing, the dialog falls to the Else branch
                ' and stays open.
                Options(CType(f, OptionsDialog))
                Continue For
            ElseIf m_closeMain AndAlso TypeOf f Is MainWindow Then
                ' Only with closeMain set: a main window is recorded by its caption and then
                ' closed.
                Seen.Add("main window: " & f.Text)
            Else
                ' Forms left alone are taken back out of the set, so a later tick can still act on
                ' them, for example once Options has been assigned.
                m_handled.Remove(f)
                Continue For
            End If
            f.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the timer stops; forms still open stay open, and Seen keeps its entries.
        m_timer.Dispose()
    End Sub
End Class
