' Adds no members, so its settings are only those inherited from PayMethodSettings.
Namespace Integrations.Payments.Galdetec.BankWireTransfers
    Public Class Settings
        Inherits Global.Galdetec.Data.Payments.PayMethodSettings

    End Class
End Namespace
