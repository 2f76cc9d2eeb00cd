' Stand-in for the Stripe SDK's StripeCard and CustomerBankAccount that GaldetecData names
' (the served Stripe.net no longer has these names): empty classes, only the names used.
Namespace Stripe
Public Class StripeCard
End Class

Public Class CustomerBankAccount
End Class
End Namespace
