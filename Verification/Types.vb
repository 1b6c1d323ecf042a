Namespace Verification

    ''' <summary>The state of a transaction line: Fix marks a line that is not scanned.</summary>
    Public Enum StatusType As Integer
        Open = 0
        Fix = 6
    End Enum

    ''' <summary>
    ''' The layout a print menu asks for: a pick list or a packing slip.
    ''' </summary>
    Public Enum MenuModeType As Integer
        PickList = 0
        PackList = 1
    End Enum

    ''' <summary>
    ''' One handheld count waiting to be posted: the item, the quantity still to place on the new
    ''' transaction's lines, and the serial or lot numbers counted with it.
    ''' </summary>
    Public Class UpdateLine
        Private m_item As String
        Private m_group As String
        Private m_qty As Double
        Private m_details As List(Of KeyValuePair(Of String, Double))

        Public Sub New(ByVal row As QBData.UpdateRow, ByVal qbd As QBData, ByVal s As String)
            m_item = row._Item
            m_group = String.Empty
            m_qty = row.Qty
            m_details = New List(Of KeyValuePair(Of String, Double))
            Dim filter As String = "TxnID = '" & row.TxnID.Replace("'", "''") & "' AND [_Item] = '" & ItemFixed & "'"
            If Not row.IsNull("Who") Then filter &= " AND Who = '" & row.Who.Replace("'", "''") & "'"
            For Each d As DataRow In qbd.LineDetailData.Select(filter)
                m_details.Add(New KeyValuePair(Of String, Double)(CStr(d("Detail")), CDbl(d("Qty"))))
            Next
        End Sub

        ''' <summary>The count u made against a group, placed on the group's component ItemName.</summary>
        Public Sub New(ByVal u As UpdateLine, ByVal ItemName As String)
            m_item = ItemName
            m_group = u.m_item
            m_qty = u.m_qty
            m_details = u.m_details
        End Sub

        Public Property Qty As Double
            Get
                Return m_qty
            End Get
            Set(ByVal value As Double)
                m_qty = value
            End Set
        End Property

        Public ReadOnly Property ItemName As String
            Get
                Return m_item
            End Get
        End Property

        ''' <summary>The group that was counted, or "" for a count of the item itself.</summary>
        Public ReadOnly Property Group As String
            Get
                Return m_group
            End Get
        End Property

        ''' <summary>The item name as a literal for a DataTable filter.</summary>
        Public ReadOnly Property ItemFixed As String
            Get
                Return m_item.Replace("'", "''")
            End Get
        End Property

        ''' <summary>Appends every serial or lot number not yet placed to prev.</summary>
        Public Function GetLIStr(ByVal prev As String) As String
            Return GetLIStr(Double.MaxValue, prev)
        End Function

        ''' <summary>Appends the serial or lot numbers for qty more units to prev, and uses them up.</summary>
        Public Function GetLIStr(ByVal qty As Double, ByVal prev As String) As String
            Dim sb As New System.Text.StringBuilder(prev)
            Do While qty > 0 AndAlso m_details.Count > 0
                Dim d As KeyValuePair(Of String, Double) = m_details(0)
                Dim take As Double = Math.Min(qty, d.Value)
                If sb.Length > 0 Then sb.Append(", ")
                sb.Append(d.Key)
                If take <> 1 Then sb.Append(" (" & take & ")")
                qty -= take
                If take < d.Value Then
                    m_details(0) = New KeyValuePair(Of String, Double)(d.Key, d.Value - take)
                Else
                    m_details.RemoveAt(0)
                End If
            Loop
            Return sb.ToString
        End Function
    End Class

End Namespace
