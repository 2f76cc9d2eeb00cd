' An empty class with no members, holding no data or behavior.
Namespace Integrations.Payments.AuthorizeNet.CreditCards
    Public Class CreditCard

    End Class
End Namespace
