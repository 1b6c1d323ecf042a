' Restricts a TextBox to numeric input and exposes it as a Decimal. Keystrokes are filtered to
' digits, backspace, one decimal separator and, when allowed, a single leading negative sign.
' Value parses the text or falls back to DefaultValue when the text is empty, and AddNumber and
' Bksp edit the text one digit at a time, clamped to Maximum and Minimum.
Imports System.Globalization
Imports System.Windows.Forms

Public Class NumericTextBox
    Inherits TextBox

    Private m_defVal As Decimal = 0

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)

        Dim sDec As String
        Dim sTemp As String
        Dim sNeg As String
        With System.Globalization.CultureInfo.CurrentCulture.NumberFormat
            sDec = .NumberDecimalSeparator
            sNeg = .NegativeSign
        End With

        sTemp = e.KeyChar.ToString
        If (Not Char.IsDigit(e.KeyChar)) Then
            ' Separator and sign come from the current culture; a non-digit key is rejected unless
            ' it is the first separator, backspace, or the sign typed at position 0 with none
            ' present yet.
            If Not (sTemp = sDec AndAlso Not Me.Text.Contains(sDec)) _
                AndAlso CStr(e.KeyChar) <> vbBack _
                AndAlso Not (AllowNegative AndAlso CStr(e.KeyChar) = sNeg AndAlso Me.SelectionStart = 0 AndAlso Not Me.Text.Contains(sNeg)) Then
                e.Handled = True
            End If
        End If

    End Sub
    Public WriteOnly Property [DefaultValue]() As Decimal
        Set(ByVal Value As Decimal)
            m_defVal = Value
        End Set
    End Property

    Public Property Value() As Decimal
        Get
            If String.IsNullOrEmpty(Me.Text) Then Return m_defVal
            Return Decimal.Parse(Me.Text)
        End Get
        Set(ByVal val As Decimal)
            Me.Text = val.ToString
        End Set
    End Property
    Public Sub AddNumber(ByVal n As Byte)
        Dim dT As String = Me.Text
        dT &= n

        ' Example: text "12" plus 3 gives "123", which exceeds a Maximum of 100, so the text
        ' becomes "100".
        If CInt(dT) > Maximum Then
            Me.Text = Maximum.ToString()
        Else
            Me.Text = dT
        End If
    End Sub
    Public Sub Bksp()
        ' The leading "0", put after a negative sign, keeps a single digit from becoming empty, so
        ' "7" turns into "07" and then "0", and "-12" into "-012" and then "-01".
        Dim dT As String = Me.Text.Insert(If(Me.Text.StartsWith(CultureInfo.CurrentCulture.NumberFormat.NegativeSign), 1, 0), "0")
        dT = dT.Substring(0, dT.Length - 1)

        If CInt(dT) < Minimum Then
            Me.Text = Minimum.ToString()
        Else
            Me.Text = dT
        End If
    End Sub
    Private m_max As Decimal
    Public Property Maximum() As Decimal
        Get
            Return m_max
        End Get
        Set(ByVal Value As Decimal)
            m_max = Value
        End Set
    End Property
    Private m_min As Decimal
    Public Property Minimum() As Decimal
        Get
            Return m_min
        End Get
        Set(ByVal Value As Decimal)
            m_min = Value
        End Set

    End Property
    Private NegOK As Boolean = False
    Public Property AllowNegative() As Boolean
        Get
            ' Negative input is allowed only when the flag is set and Minimum is below zero.
            Return NegOK AndAlso Minimum < 0
        End Get
        Set(ByVal Value As Boolean)
            NegOK = Value
        End Set
    End Property
End Class
