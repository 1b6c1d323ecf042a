Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs the handheld program as Base joins it (Base.Start builds the splash, the data and every
''' form, then shows the main screen) on one UI thread, answers its message boxes, and reaches
''' the forms' controls and handlers. Tests run under Xvfb with MONO_IOMAP=all.
''' </summary>
Public NotInheritable Class MobileApp

    Private Shared ui As Thread
    Private Shared ReadOnly work As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private Shared ReadOnly answers As New Queue(Of String)
    Private Shared boxTimer As System.Windows.Forms.Timer

    ''' <summary>The message boxes shown since the last Start: "caption: text -> answer".</summary>
    Public Shared ReadOnly Boxes As New List(Of String)

    Public Shared ReadOnly Property AppPath() As String
        Get
            Return Base.This.AppPath
        End Get
    End Property

    Public Shared Function AppFile(ByVal name As String) As String
        Return Path.Combine(AppPath, name)
    End Function

    ''' <summary>Runs the action on the UI thread and waits for it.</summary>
    Public Shared Sub Run(ByVal action As Action)
        If ui Is Nothing Then
            ui = New Thread(AddressOf Pump)
            ui.SetApartmentState(ApartmentState.STA)
            ui.IsBackground = True
            ui.Start()
        End If
        Dim err As Exception = Nothing
        Using done As New ManualResetEventSlim
            work.Add(Sub()
                         Try
                             action()
                         Catch ex As Exception
                             err = ex
                         End Try
                         done.Set()
                     End Sub)
            If Not done.Wait(120000) Then Throw New TimeoutException("UI thread did not finish")
        End Using
        If err IsNot Nothing Then Throw New Exception(err.Message & " | " & String.Join(" / ", Boxes), err)
    End Sub

    Private Shared Sub Pump()
        boxTimer = New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler boxTimer.Tick, AddressOf AnswerBoxes
        boxTimer.Start()
        For Each a As Action In work.GetConsumingEnumerable()
            a()
        Next
    End Sub

    ''' <summary>
    ''' Starts the program as Main does, without its message loop. A clean start empties the
    ''' program's folders first; otherwise it is a restart after the last run was killed.
    ''' </summary>
    Public Shared Sub Start(Optional ByVal clean As Boolean = True)
        Reset(clean)
        Base.Start()
        Application.DoEvents()
    End Sub

    ''' <summary>Closes the forms of the last start, and empties the program's folders when clean.</summary>
    Public Shared Sub Reset(ByVal clean As Boolean)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Hide()
            f.Dispose()
        Next
        If clean Then
            For Each d As String In New String() {"Imports", "Exports", "TEMP", "DATA"}
                If Directory.Exists(AppFile(d)) Then Directory.Delete(AppFile(d), True)
            Next
            For Each f As String In New String() {"state.sav", "Settings.xml", "DebugLog.txt"}
                File.Delete(AppFile(f))
            Next
        End If
        answers.Clear()
        Boxes.Clear()
        Base.CurrentSite = String.Empty
        Base.CurrentBin = String.Empty
        Base.StateInProgress = False
        Base.StateReader = Nothing
        ' The last start's scanner hears the trigger no more.
        If Base.Scanner IsNot Nothing Then Application.RemoveMessageFilter(CType(Base.Scanner, IMessageFilter))
    End Sub

    ''' <summary>Queues the buttons ("Yes", "No", "Cancel", "OK") that answer the next message boxes.</summary>
    Public Shared Sub Answer(ByVal ParamArray buttons() As String)
        For Each b As String In buttons
            answers.Enqueue(b)
        Next
    End Sub

    Private Shared Sub AnswerBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.GetType().Name <> "MessageBoxForm" OrElse Not f.Visible Then Continue For
            Dim text As String = CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
            Dim answer As String = If(answers.Count > 0, answers.Dequeue(), "OK")
            Dim bt As Button = f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = answer)
            If bt Is Nothing Then bt = f.Controls.OfType(Of Button)().First()
            Boxes.Add(f.Text & ": " & text.Replace(vbCrLf, " ") & " -> " & bt.Text)
            bt.PerformClick()
        Next
    End Sub

    ''' <summary>The screen Base shows now.</summary>
    Public Shared ReadOnly Property Top() As MForm
        Get
            Return Base.TopForm
        End Get
    End Property

    ''' <summary>A control, menu item or other member of a form, by its name.</summary>
    Public Shared Function Member(ByVal owner As Object, ByVal name As String) As Object
        Dim flags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.IgnoreCase
        Dim t As Type = owner.GetType()
        Do While t IsNot Nothing
            Dim p As PropertyInfo = t.GetProperty(name, flags Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing AndAlso p.GetIndexParameters().Length = 0 Then Return p.GetValue(owner, Nothing)
            Dim fi As FieldInfo = t.GetField(name, flags Or BindingFlags.DeclaredOnly)
            If fi IsNot Nothing Then Return fi.GetValue(owner)
            t = t.BaseType
        Loop
        Throw New MissingMemberException(owner.GetType().Name, name)
    End Function

    ''' <summary>
    ''' Clicks an enabled button, control or menu item of the screen shown now, then lets the
    ''' screen handle what the click raised (not inside the program's own message loop, whose quit
    ''' message that would take).
    ''' </summary>
    Public Shared Sub Click(ByVal name As String, Optional ByVal pump As Boolean = True)
        Dim target As Object = Member(Top, name)
        If TypeOf target Is MenuItem Then
            Dim mi As MenuItem = CType(target, MenuItem)
            If Not mi.Enabled Then Throw New InvalidOperationException(name & " is disabled")
            mi.PerformClick()
        Else
            Dim c As Control = CType(target, Control)
            If Not c.Enabled Then Throw New InvalidOperationException(name & " is disabled")
            GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {EventArgs.Empty})
        End If
        If pump Then Application.DoEvents()
    End Sub

    ''' <summary>Calls a handler or other method of the screen shown now.</summary>
    Public Shared Function Invoke(ByVal name As String, ByVal ParamArray args() As Object) As Object
        Dim m As MethodInfo = Top.GetType().GetMethod(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim r As Object = m.Invoke(Top, args)
        Application.DoEvents()
        Return r
    End Function

    ''' <summary>Writes a transaction file T&lt;refn&gt;.txt: its header, then each DT line with its LI lines.</summary>
    Public Shared Sub WriteTxn(ByVal folder As String, ByVal refn As String, ByVal mode As Integer, ByVal ParamArray lines() As String)
        Dim sb As New System.Text.StringBuilder
        sb.Append(String.Join(vbTab, "HD", "TX" & refn, refn, "Customer " & refn, "12/01/2026", "Open", CStr(mode), "Q*#") & vbCrLf)
        For Each l As String In lines
            sb.Append(l & vbCrLf)
        Next
        Directory.CreateDirectory(AppFile(folder))
        File.WriteAllText(Path.Combine(AppFile(folder), "T" & refn & ".txt"), sb.ToString())
    End Sub

    ''' <summary>A DT line: item, barcode, ordered and counted quantity, then the optional site and bin.</summary>
    Public Shared Function DT(ByVal name As String, ByVal bar As String, ByVal qty As Integer, ByVal cnt As Integer, Optional ByVal site As String = "", Optional ByVal bin As String = "") As String
        Return String.Join(vbTab, "DT", name, bar, name & " item", "Shelf " & name, CStr(qty), CStr(cnt), "False", "False", "ea", site, "1", CStr(qty), bin)
    End Function

    ''' <summary>A DT line whose item takes serial numbers.</summary>
    Public Shared Function SerialDT(ByVal name As String, ByVal bar As String, ByVal qty As Integer, Optional ByVal site As String = "", Optional ByVal bin As String = "") As String
        Return DT(name, bar, qty, 0, site, bin).Replace(vbTab & "False" & vbTab & "False" & vbTab, vbTab & "True" & vbTab & "False" & vbTab)
    End Function

    ''' <summary>Saves the settings screen's keypad choice, which picks the screen that Scan opens.</summary>
    Public Shared Sub SaveScanKeys(ByVal keys As Boolean)
        Click("MuSettings")
        CType(Member(Top, "ChScanKeys"), CheckBox).Checked = keys
        Click("BtSave")
        Click("BtClose")
    End Sub

    ''' <summary>The lines of a file in the data folder.</summary>
    Public Shared Function DataLines(ByVal name As String) As String()
        Return File.ReadAllText(Path.Combine(AppFile("DATA"), name)).Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

End Class
