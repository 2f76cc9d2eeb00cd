' Holds one bank account's details as plain string and flag members with no logic of its own, and
' an error text can travel with the record.
Namespace Payments
Public Class BankAccount
    Public Property Id As String
    ''' <summary>
    ''' accountName, customerId and errorMessage are public fields rather than properties, so code
    ''' that reflects over properties alone will not see them.
    ''' </summary>
    Public accountName As String
    Public customerId As String
    Public Property accountType As String
    Public Property eCheckType As String
    Public Property accountHolderName As String
    Public Property accountHolderType As String
    Public Property bankName As String
    Public Property country As String
    Public Property currencyCode As String
    Public Property fingerprint As String
    Public Property accountLast4 As String
    Public Property accountNumberMask As String
    Public Property accountNumber As String
    Public Property routingNumber As String
    Public Property status As String
    Public Property phone As String
    ''' <summary>
    ''' Nothing here ties isDefault to galdetecInternalDefault; the two flags are set independently.
    ''' </summary>
    Public Property isDefault As Boolean
    Public Property galdetecInternalDefault As Boolean
    ' error
    Public errorMessage As String
End Class
End Namespace
