' Holds a card payment method's settings, extending the shared payment-method settings with two
' key/pin pairs and on/off flags for six card brands.
Imports Galdetec.Data.Payments

Namespace Integrations.Payments.USAePay.CreditCards
    Public Class Settings
        Inherits PayMethodSettings

        Public Property sourceKey As String
        Public Property pin As String
        Public Property sb_sourceKey As String
        Public Property sb_pin As String

        ''' <summary>
        ''' Each Boolean independently switches one card brand on or off for this method.
        ''' </summary>
        Public Property mc As Boolean
        Public Property visa As Boolean
        Public Property amex As Boolean
        Public Property disc As Boolean
        Public Property diners As Boolean
        Public Property jcb As Boolean



    End Class
End Namespace
