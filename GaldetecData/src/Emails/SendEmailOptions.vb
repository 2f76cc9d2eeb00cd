Imports Newtonsoft.Json.Linq
Namespace Emails
    Public Class SendEmailOptions

        Property companyDisplayName As String

        ''' <summary>
        ''' No initializer, so customer_path is Nothing until set, unlike the address and invoice
        ''' lists, which start empty.
        ''' </summary>
        Property customer_path As JArray

        ''' <summary>
        ''' Email address to send email to
        ''' </summary>
        Property toEmailAddress As String

        ''' <summary>
        ''' If staff user has selected specific email addresses from the UI
        ''' </summary>
        Property staffUserEmailAddresses As New List(Of EmailAddress)

        ''' <summary>
        ''' Set if staff user is only sending email to one email address
        ''' </summary>
        Property toEmailAddresses As New List(Of EmailAddress)

        ''' <summary>
        ''' Set if staff user is only CCing one email address
        ''' </summary>
        Property ccEmailAddress As String

        ''' <summary>
        ''' Starts as an empty list and is kept separately from the single ccEmailAddress string.
        ''' </summary>
        Property ccEmailAddresses As New List(Of EmailAddress)

        ''' <summary>
        ''' Create list of invoices to send and send to client(s)
        ''' </summary>
        Property sendInvoices As New List(Of InvoiceToSend)

        Property co_email As String
    End Class
End Namespace
