' Holds a storeBankAccounts flag, False by default, and two sourceKey/pin pairs, one prefixed sb_,
' as plain properties.
Namespace Integrations.Payments.USAePay.ACH
    Public Class Settings
        Inherits Global.Galdetec.Data.Payments.PayMethodSettings

        Public Property storeBankAccounts As Boolean
        Public Property sourceKey As String
        Public Property pin As String
        Public Property sb_sourceKey As String
        Public Property sb_pin As String

    End Class
End Namespace
