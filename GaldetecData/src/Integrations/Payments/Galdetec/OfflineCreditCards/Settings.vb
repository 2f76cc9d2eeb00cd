' Holds four Boolean flags, mc, visa, amex and disc, on a PayMethodSettings subclass; each is
' False until set.
Namespace Integrations.Payments.Galdetec.OfflineCreditCards
    Public Class Settings
        Inherits Global.Galdetec.Data.Payments.PayMethodSettings

        Public Property mc As Boolean
        Public Property visa As Boolean
        Public Property amex As Boolean
        Public Property disc As Boolean

    End Class
End Namespace
