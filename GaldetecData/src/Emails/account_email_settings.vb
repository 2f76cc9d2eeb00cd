' Plain data holders for account email settings with nested SMTP settings, values for an SMTP
' connection test, and the result of checking whether an email address is in use.
Namespace Emails
    Public Class AccountEmailSettings
        Property accountingPlatform As String
        Property invoiceTemplateFile As String
        Property accountSummaryStyle As Integer
        Property automationNotifyEmail As String
        Property confirmEmail As String
        Property galdetecBranding As Boolean
        ''' <summary>
        ''' Created with New, so a fresh settings object already has SMTP settings rather than
        ''' Nothing.
        ''' </summary>
        Property accountSMTPSettings As New AccountSMTPSettings
    End Class

    Public Class SMTPtestData
        Property smtpHost As String
        ''' <summary>
        ''' Held as text, not a number.
        ''' </summary>
        Property smtpPort As String
        Property smtpTLS As Boolean
        Property smtpUser As String
        Property smtpPass As String
    End Class

    Public Class EmailCheck
        Property inUse As Boolean
        ''' <summary>
        ''' Nullable, so a check result can carry no user record id.
        ''' </summary>
        Property userRecId As Integer?
        Property customerId As String
        Property userType As String
        Property fullName As String
        Property CompanyName As String
    End Class
End Namespace
