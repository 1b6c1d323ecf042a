''' <summary>
''' A transaction's line-item detail mode (the MODE field of its header): bit 1 serial numbers,
''' bit 2 lot numbers, bit 4 ask for the detail on every scan. Without serial or lot numbers the
''' detail is off.
''' </summary>
Public Structure LineItemDetailType
    Private m_mode As Short

    Public Sub New(ByVal mode As Short)
        m_mode = mode
    End Sub

    Public ReadOnly Property IsSerial() As Boolean
        Get
            Return (m_mode And 1) <> 0
        End Get
    End Property

    Public ReadOnly Property IsLot() As Boolean
        Get
            Return (m_mode And 2) <> 0
        End Get
    End Property

    Public ReadOnly Property IsAutoPrompt() As Boolean
        Get
            Return (m_mode And 4) <> 0
        End Get
    End Property

    Public ReadOnly Property IsDisabled() As Boolean
        Get
            Return Not IsSerial AndAlso Not IsLot
        End Get
    End Property
End Structure
