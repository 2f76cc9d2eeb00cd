' Holds one card's billing address, brand, expiry and masked or raw number as plain settable
' properties with no validation. An error text can travel with the record instead of card data.
Namespace Payments
Public Class CreditCard
    Public Property Id As String
    Public Property cardName As String
    Public Property customerId As String
    Public Property token As String
    Public Property addressLine1 As String
    Public Property addressLine2 As String
    Public Property city As String
    Public Property stateProvince As String
    Public Property PostalCode As String
    Public Property country As String
    Public Property cardTypeBrand As String
    ''' <summary>
    ''' cardType is an enum while cardTypeBrand is free text; nothing keeps the two consistent.
    ''' </summary>
    Public Property cardType As GALDETECCardType
    Public Property cardCountryCode As String
    ''' <summary>
    ''' Expiry month and year are strings, so no range or format is enforced here.
    ''' </summary>
    Public Property expMonth As String
    Public Property expYear As String
    Public Property cardCode As String
    Public Property fingerprint As String
    Public Property cardNumber As String
    Public Property cardMask As String
    Public Property cardholderName As String
    Public Property firstName As String
    Public Property lastName As String
    Public Property phone As String
    Public Property isDefault As Boolean
    ''' <summary>
    ''' Both default flags are independent; setting one leaves the other unchanged.
    ''' </summary>
    Public Property galdetecInternalDefault As Boolean
    Public Property errorMessage As String
End Class
End Namespace
