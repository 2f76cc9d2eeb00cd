' Holds one stored payment method for a customer as a plain data object with no logic of its own.
' It joins the payment and gateway type enums, the gateway description and up to three
' account-detail objects: card, bank account and check-draft checking account.
Imports Galdetec.enums

Namespace Payments
Public Class CustomerPaymentMethod
    Public Property Id As String
    Public Property customerId As String 'int null,
    Public Property payTypeId As GALDETECPaymentType 'int not null references payTypes(recId),
    Public Property gatewayType As GALDETECPaymentGatewayType
    Public Property paymentGateway As PaymentGateway
    Public Property createDate As DateTime
    ''' <summary>
    ''' Each Unix integer is a separate property from its DateTime. Nothing here keeps the two in
    ''' step, so whoever fills this object must set both.
    ''' </summary>
    Public Property createDateUnix As Integer
    Public Property lastUpdated As DateTime
    Public Property lastUpdatedUnix As Integer
    Public Property logoFontClass As String
    Public Property logoImagePath As String
    Public Property isDefault As Boolean 'int not null default 0

    Public Property creditCard As CreditCard
    Public Property bankAccount As BankAccount
    Public Property checkDraftCheckingAccount As CheckDraftCheckingAccount
End Class
End Namespace
