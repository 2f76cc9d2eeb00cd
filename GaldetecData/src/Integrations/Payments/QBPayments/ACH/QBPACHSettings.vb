' ACH payment-method settings that add one storeAccounts flag.
Namespace Integrations.Payments.QBPayments.ACH
    Public Class QBPACHSettings
        Inherits Global.Galdetec.Data.Payments.PayMethodSettings

        Public storeAccounts As Boolean

    End Class
End Namespace
