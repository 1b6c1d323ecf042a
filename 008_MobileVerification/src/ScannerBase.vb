Namespace Global.ScannerBase

    ''' <summary>
    ''' The barcode scanner as the screens use it: a screen arms it while it is shown and receives
    ''' each barcode read through Scan.
    ''' </summary>
    Public Interface IScanner

        Delegate Sub ScanEventHandler(ByVal source As Object, ByVal e As ScanEventArgs)

        Class ScanEventArgs
            Inherits EventArgs

            Private ReadOnly m_scan As String

            Public Sub New(ByVal scan As String)
                m_scan = scan
            End Sub

            ''' <summary>The text of the barcode read.</summary>
            Public ReadOnly Property Scan() As String
                Get
                    Return m_scan
                End Get
            End Property
        End Class

        Event Scan As ScanEventHandler

        ReadOnly Property IsScanner() As Boolean

        WriteOnly Property Enabled(ByVal form As Form) As Boolean

        ReadOnly Property SerialNumber() As String

    End Interface

    ''' <summary>
    ''' The handheld's scanner: one decoding control. Enabled(form) arms it for that form, where
    ''' the trigger key (Pause, a key the forms do not otherwise use) reads a barcode whatever
    ''' control of the form has the keyboard; each barcode decoded raises Scan with its text.
    ''' </summary>
    Public Class DeviceScanner
        Implements IScanner, IMessageFilter

        Public Const TriggerKey As Keys = Keys.Pause

        Private ReadOnly m_decoder As LANLETIX.DataCollection.PDTDecoding.DecodeControl
        Private ReadOnly m_armed As New List(Of Form)

        Public Event Scan As IScanner.ScanEventHandler Implements IScanner.Scan

        ''' <summary>Connects the decoder; when it does not connect there is no scanner.</summary>
        Public Sub New()
            Try
                m_decoder = New LANLETIX.DataCollection.PDTDecoding.DecodeControl
                m_decoder.AutoLEDs = True
                AddHandler m_decoder.DecodeEvent, AddressOf Decoded
                Application.AddMessageFilter(Me)
            Catch ex As LANLETIX.DataCollection.Decoding.DecodeException
                m_decoder = Nothing
            End Try
        End Sub

        Public ReadOnly Property IsScanner() As Boolean Implements IScanner.IsScanner
            Get
                Return m_decoder IsNot Nothing
            End Get
        End Property

        Public WriteOnly Property Enabled(ByVal form As Form) As Boolean Implements IScanner.Enabled
            Set(ByVal value As Boolean)
                If value = m_armed.Contains(form) Then Return
                If value Then
                    m_armed.Add(form)
                Else
                    m_armed.Remove(form)
                End If
                m_decoder.AutoScan = m_armed.Count > 0
            End Set
        End Property

        Public ReadOnly Property SerialNumber() As String Implements IScanner.SerialNumber
            Get
                Return LANLETIX.DataCollection.PDTDevice.UtilMethods.SerialNumber()
            End Get
        End Property

        ''' <summary>The trigger key down, heard before the control that has the keyboard, or with none.</summary>
        Private Function TriggerDown(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            Const WM_KEYDOWN As Integer = &H100
            Dim c As Control = Control.FromChildHandle(m.HWnd)
            If m.Msg = WM_KEYDOWN AndAlso m.WParam.ToInt32() = TriggerKey AndAlso m_armed.Count > 0 AndAlso (c Is Nothing OrElse m_armed.Contains(c.FindForm())) Then
                m_decoder.ScanBarcode()
                Return True
            End If
            Return False
        End Function

        Private Sub Decoded(ByVal sender As Object, ByVal e As LANLETIX.DataCollection.Decoding.DecodeEventArgs)
            If e.DecodeMsg.rResult = LANLETIX.DataCollection.Decoding.Result.RESULT_SUCCESS Then
                RaiseEvent Scan(Me, New IScanner.ScanEventArgs(e.DecodeMsg.pchMessage))
            End If
        End Sub
    End Class

End Namespace
