' Square credit-card configuration layered on PayMethodSettings: separate sandbox and production
' app id and access token pairs, a card-storage flag, and one Boolean per card brand.
Imports Galdetec.Data.Payments
Namespace Integrations.Payments.Square.CreditCards
Public Class Settings
    Inherits PayMethodSettings
    Public Property storeCards As Boolean
    Public Property sandbox_app_id As String
    Public Property sandbox_access_token As String
    Public Property prod_app_id As String
    Public Property prod_access_token As String
    ''' <summary>
    ''' Brand flags are plain Booleans, so any brand left unset stays False.
    ''' </summary>
    Public Property mc As Boolean
    Public Property visa As Boolean
    Public Property amex As Boolean
    Public Property disc As Boolean
    Public Property unionpay As Boolean
    Public Property jcb As Boolean

End Class
End Namespace
