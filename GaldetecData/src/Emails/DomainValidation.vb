Namespace Emails
    Public Class DomainValidation
        Property domain As String

        ''' <summary>
        ''' Set to true if email domain exists on account
        ''' </summary>
        Property exists As Boolean

        ''' <summary>
        ''' Set to exists status of all dns records below
        ''' </summary>
        Property isValidated As Boolean

        ''' <summary>
        ''' Each DNS record (SPF, DKIM, return path) has its own status, example and error strings.
        ''' </summary>
        Property spf_status As String
        Property spf_example As String
        Property spf_error As String

        Property dkim_status As String
        Property dkim_example As String
        ''' <summary>
        ''' DKIM has a second example field, dkim_record_example, alongside dkim_example.
        ''' </summary>
        Property dkim_record_example As String
        Property dkim_error As String

        Property return_path_status As String
        Property return_path_example As String
        Property return_path_error As String


    End Class
End Namespace
