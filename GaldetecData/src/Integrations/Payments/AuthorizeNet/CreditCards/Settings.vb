' Holds this payment method's configuration as plain auto-properties on a PayMethodSettings
' subclass. The class has no logic, so callers set and read every value.
Namespace Integrations.Payments.AuthorizeNet.CreditCards
    Public Class Settings
        Inherits Global.Galdetec.Data.Payments.PayMethodSettings

        Public Property storeCards As Boolean
        Public Property username As String
        Public Property transKey As String
        ''' <summary>
        ''' The sb_ pair parallels username and transKey, and nothing here chooses which pair
        ''' applies.
        ''' </summary>
        Public Property sb_username As String
        Public Property sb_transKey As String
        ''' <summary>
        ''' Each of mc, visa, amex and disc has a Boolean flag plus matching _qbref and _deposit
        ''' strings. The flags default to False and do not gate the strings.
        ''' </summary>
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
        Public Property sealCode As String

    End Class
End Namespace
