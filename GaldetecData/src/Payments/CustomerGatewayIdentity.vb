' Pairs a gateway-side profile id with the PaymentGatewayBrand it belongs to.
Namespace Payments
    Public Class CustomerGatewayIdentity
        Public Property profileId As String
        Public Property brand As PaymentGatewayBrand
    End Class
End Namespace
