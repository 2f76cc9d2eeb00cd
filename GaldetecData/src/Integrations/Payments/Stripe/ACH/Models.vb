' Plain data shapes for Stripe: a verification request pairing a customer and bank account with
' two Decimal amounts, and ACH and card settings that extend PayMethodSettings with live and test
' key pairs.
Namespace Integrations.Payments.Stripe.ACH
Public Class BankAccountVerifyRequest
    Public Property CustomerId As String
    Public Property BankAccountId As String
    Public Property AmountOne As Decimal
    Public Property AmountTwo As Decimal

End Class
Public Class Settings
    Inherits Global.Galdetec.Data.Payments.PayMethodSettings
    Public Property storeBankAccounts As Boolean
    Public Property live_secretKey As String
    Public Property live_publicKey As String
    Public Property test_secretKey As String
    Public Property test_publicKey As String
End Class
End Namespace
Namespace Integrations.Payments.Stripe.CreditCards
''' <summary>
''' This class shares the name Settings with the ACH class above, so only the enclosing namespace
''' tells them apart.
''' </summary>
Public Class Settings
    Inherits Global.Galdetec.Data.Payments.PayMethodSettings
    Public Property storeCards As Boolean
    Public Property live_secretKey As String
    Public Property live_publicKey As String
    Public Property test_secretKey As String
    Public Property test_publicKey As String
    Public Property mc As Boolean
    Public Property visa As Boolean
    Public Property amex As Boolean
    Public Property disc As Boolean
    Public Property diners As Boolean
    Public Property jcb As Boolean

End Class
End Namespace
