' Holds credentials, a postUrl and per-card flags with _qbref and _deposit strings. These match
' the AuthorizeNet CreditCards settings, minus storeCards and sealCode.
Namespace Integrations.Payments.PayJunction.CreditCards
    Public Class Settings
        Inherits Global.Galdetec.Data.Payments.PayMethodSettings

        Public Property username As String
        Public Property transKey As String
        ''' <summary>
        ''' The sb_ credentials parallel username and transKey, and nothing here chooses between
        ''' them.
        ''' </summary>
        Public Property sb_username As String
        Public Property sb_transKey As String
        ''' <summary>
        ''' A plain String, with no URL format check.
        ''' </summary>
        Public Property postUrl As String
        Public Property mc As Boolean
        Public Property mc_qbref As String
        Public Property mc_deposit As String
        Public Property visa As Boolean
        Public Property visa_qbref As String
        Public Property visa_deposit As String
        Public Property amex As Boolean
        Public Property amex_qbref As String
        Public Property amex_deposit As String
        Public Property disc As Boolean
        Public Property disc_qbref As String
        Public Property disc_deposit As String

    End Class
End Namespace
