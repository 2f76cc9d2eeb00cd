' Plain data holder for a payment gateway brand: an integer Id, name, slug, one flag and two logo
' fields, with no logic.
Namespace Payments
    Public Class PaymentGatewayBrand

        Public Property Id As Integer
        Public Property brandName As String
        Public Property slug As String
        Public Property hasCustomerProfileId As Boolean
        Public Property logoFontClass As String
        Public Property logoImagePath As String

    End Class
End Namespace
