Namespace Verification

    ''' <summary>
    ''' The part of the program's window that knows the program's name and the accounts a new
    ''' transaction may be posted to.
    ''' </summary>
    Public MustInherit Class AccountBaseClass
        Inherits Form

        Public MustOverride ReadOnly Property ProgramName() As String

        ''' <summary>True when the new transaction needs an account that the user picks.</summary>
        Public Overridable ReadOnly Property TxnNeedsAccount() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>The accounts to pick from; a part adds those that QuickBooks holds.</summary>
        Public Overridable Function GetAccountList(ByVal QBD As QBData) As List(Of Account)
            Return New List(Of Account)
        End Function

        Public Class Account
            Public ReadOnly FullName As String
            Public ReadOnly AccountNumber As String

            Public Sub New(ByVal FullName As String, ByVal AccountNumber As String)
                Me.FullName = FullName
                Me.AccountNumber = AccountNumber
            End Sub

            Public Overrides Function ToString() As String
                If String.IsNullOrEmpty(AccountNumber) Then Return FullName
                Return AccountNumber & " " & FullName
            End Function
        End Class
    End Class

End Namespace
