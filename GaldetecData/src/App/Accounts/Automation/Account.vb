' Carries one account's automation settings as plain properties: sender and portal details, data
' month and day counts, three numbered past-due tiers, email templates, summary style and locale,
' SMTP values and a list of sync summaries. There are no methods, so nothing here keeps these
' fields consistent with each other. Thirteen String properties start as empty strings rather than
' Nothing.
Namespace App.Accounts.Automation

    Public Class Account

        Property Id As Integer
        Property portalURL As String = ""
        Property companyName As String = ""
        Property fromAddress As String = ""
        Property fromName As String = ""
        Property confirmEmail As String = ""
        Property automationNotifyEmail As String = ""
        Property filterZeroDollarFromEmails As Boolean
        Property dataMonths As Integer
        Property dataDays As Integer


        'past due email settings
        Property past_due_credit As Boolean
        ''' <summary>
        ''' Each of the three tiers repeats one pattern: a Boolean flag, then two Int16 values named
        ''' aging and next, paired with the matching tier subject and body strings below.
        ''' </summary>
        Property past_due_1 As Boolean
        Property past_due_aging_1 As Int16
        Property past_due_next_1 As Int16
        Property past_due_2 As Boolean
        Property past_due_aging_2 As Int16
        Property past_due_next_2 As Int16
        Property past_due_3 As Boolean
        Property past_due_aging_3 As Int16
        Property past_due_next_3 As Int16
        ''' <summary>
        ''' The six tier template strings have no initializer, so they are Nothing until assigned,
        ''' unlike the empty-string defaults elsewhere in this class.
        ''' </summary>
        Property tier_1_template_subject As String
        Property tier_2_template_subject As String
        Property tier_3_template_subject As String
        Property tier_1_template_body As String
        Property tier_2_template_body As String
        Property tier_3_template_body As String


        Property emailTemplate As String = ""
        Property emailSubjectLine As String = ""
        Property invoiceTemplateFile As String = ""


        ''' <summary>
        ''' Defaults to 1 when never set; locale below is an Integer here, while
        ''' AccountSummaryOptions keeps its locale as a String.
        ''' </summary>
        Property accountSummaryStyle As Integer = 1
        Property locale As Integer


        Property smtpHost As String = ""
        ''' <summary>
        ''' The port is kept as a String, so any numeric conversion happens wherever these values
        ''' are used.
        ''' </summary>
        Property smtpPort As String = ""
        Property smtpTls As Boolean = False
        Property smtpUser As String = ""
        Property smtpPass As String = ""

        ''' <summary>
        ''' No initializer, so this list is Nothing until assigned and must be created before adding
        ''' entries.
        ''' </summary>
        Property syncSummaryList As List(Of String) 'string json of sync summary at a given time

    End Class
End Namespace
