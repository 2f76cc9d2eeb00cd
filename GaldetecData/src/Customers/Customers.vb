' Defines data shapes for customers: a customer's link to an accounting account with a balance and
' note, an entry in a customer hierarchy carrying its depth, and a customer type record. None of
' these classes contains logic.
Namespace Customers

#Region "QB Customer / Account Weak Entity"

    Public Class CustomerQBAccount
        Public Property id As String
        Public Property accountLabel As String
        Public Property qbaccount_id As String
        Public Property accountBalance As Decimal
        Public Property accountNote As String
        ''' <summary>
        ''' The linked account object is stored alongside qbaccount_id, and nothing here keeps the
        ''' two in agreement.
        ''' </summary>
        Public Property QBAccount As Integrations.Accounting.QBD.Account
    End Class

#End Region

#Region "Recursive Path"

    Public Class CustomerRecursivePath

        Public Property customerId As String
        Public Property currency As App.currency_definition
        Public Property domain As String
        Public Property enabled As Boolean
        Public Property displayName As String
        Public Property archived As Boolean
        Public Property archivedTag As String
        ''' <summary>
        ''' The depth is stored as a Short, which limits it to 32767.
        ''' </summary>
        Public Property subLevel As Short
        Public Property logoUrl As String

    End Class

#End Region

#Region "Customer Type"

    Public Class CustomerType

        Public Property Id As String
        Public Property Name As String
        Public Property FullName As String
        Public Property isActive As Boolean

    End Class

#End Region


End Namespace
