' Data shapes for QuickBooks Payments card payments. Settings turns individual card brands on or
' off and controls whether cards are stored. Card, CardFull and CardWithCVC are overlapping views
' of one card, and each one shares CardAddress. A TokenRequest wraps a CardWithCVC and gets a
' TokenResponse value. A ChargeRequest charges by token or by card on file, with a context, and a
' Charge returns the result, including its Card.
Namespace Integrations.Payments.QBPayments.CreditCards
    Public Class Settings
        Inherits Global.Galdetec.Data.Payments.PayMethodSettings
        ''' <summary>
        ''' Like the ACH setting, this is a field, while the brand flags below are properties.
        ''' </summary>
        Public storeCards As Boolean
        Public Property mc As Boolean
        Public Property visa As Boolean
        Public Property amex As Boolean
        Public Property disc As Boolean
        Public Property jcb As Boolean
        Public Property diners As Boolean
    End Class

    Public Class Card
        Public Property id As String
        ''' <summary>
        ''' The number, expiry and name strings start as "" instead of Nothing, so code that reads
        ''' them without assigning them gets empty text.
        ''' </summary>
        Public Property number As String = ""
        Public Property expMonth As String = ""
        Public Property expYear As String = ""
        Public Property name As String = ""
        Public Property address As CardAddress
        Public Property cardType As String
        Public Property created As String
        Public Property updated As String
        Public Property isBusiness As Boolean
        Public Property [default] As Boolean
    End Class

    Public Class CardAddress
        Public Property streetAddress As String
        Public Property city As String
        Public Property region As String
        Public Property country As String
        Public Property postalCode As String

    End Class

    Public Class CardFull
        Public Property id As String
        Public Property number As String = ""
        Public Property expMonth As String = ""
        Public Property expYear As String = ""
        Public Property name As String = ""
        Public Property address As CardAddress
        Public Property isDefault As Boolean
        ''' <summary>
        ''' Only CardFull carries a masked number and isDefault; Card uses default instead.
        ''' </summary>
        Public Property cardMask As String
        Public Property cardType As String
    End Class

    Public Class ChargeRequest
        ''' <summary>
        ''' The property and its type are both named context, and VB resolves this because the type
        ''' name stands after As.
        ''' </summary>
        Public Property context As context
        ''' <summary>
        ''' Double, unlike the Decimal amounts in the ACH models.
        ''' </summary>
        Public Property amount As Double
        Public Property cardOnFile As String
        Public Property token As String
        Public Property currency As String
        Public Property capture As Boolean
        Public Property description As String
    End Class

    Public Class context
        Public Property mobile As Boolean
        Public Property isEcommerce As Boolean
    End Class

    Public Class Charge
        Public Property id As String
        Public Property created As String
        Public Property status As String
        Public Property amount As Double
        Public Property cardOnFile As String
        Public Property currency As String
        Public Property token As String
        Public Property card As Card
        Public Property capture As Boolean
        Public Property authCode As String
        Public Property description As String
    End Class

    Public Class CardWithCVC
        Public Property id As String
        Public Property number As String = ""
        Public Property expMonth As String = ""
        Public Property expYear As String = ""
        Public Property name As String = ""
        ''' <summary>
        ''' The CVC exists only in this card view, which is the one used in token requests.
        ''' </summary>
        Public Property cvc As String = ""
        Public Property address As CardAddress
        Public Property cardType As String
        Public Property created As String
        Public Property updated As String
        Public Property isBusiness As Boolean

    End Class

    Public Class TokenRequest
        Public Property card As CardWithCVC
    End Class

    Public Class TokenResponse
        Public Property value As String
    End Class
End Namespace
