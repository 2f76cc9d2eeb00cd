' Holds billing configuration in one object: an endpoint, admin credentials, a settings account
' id, per-method test-mode switches, and credentials kept side by side in live and test variants.
' No code here chooses between the live and test sets.
Namespace App
Public Class BillingSettings
    Public Property galdetecBillingEndpoint As String
    Public Property whmcs_admin_user As String
    Public Property whmcs_admin_pass As String
    Public Property StripeSettingAccountId As Integer
    Public Property StripeCardTestMode As Boolean
    Public Property StripeACHTestMode As Boolean
    ''' <summary>
    ''' Unlike the Boolean test-mode switches, PPTransactionMode is a free string, so nothing here
    ''' limits the values it can hold.
    ''' </summary>
    Public Property PPTransactionMode As String
    Public Property PPExpressCheckoutTestMode As Boolean
    Public Property PPExpressCheckoutLiveAPIUsername As String
    Public Property PPExpressCheckoutLiveAPIPassword As String
    Public Property PPExpressCheckoutLiveAPISignature As String
    Public Property PPExpressCheckoutTestAPIUsername As String
    Public Property PPExpressCheckoutTestAPIPassword As String
    Public Property PPExpressCheckoutTestAPISignature As String
End Class

End Namespace
