' Plain data classes describe an outgoing email: its sender and recipient lists, subject and body,
' template and invoice payloads, attachments, per-send flags, and the SMTP settings for an account
' or the defaults. The only logic is in the Email constructor, which fills in every collection and
' the sender so that they start empty rather than Nothing. The classes hold no shared state and
' need no set order of calls; whatever fills the properties sets them directly.
Namespace Emails

    ''' <summary>
    ''' A new Email starts with empty To, Cc and Bcc lists, so callers can add recipients without
    ''' checking for Nothing first.
    ''' </summary>
    Public Class Email
        Public Property emailFrom As EmailAddress
        Public Property emailToRecipients As List(Of EmailAddress)
        Public Property emailCcRecipients As List(Of EmailAddress)
        Public Property emailBccRecipients As List(Of EmailAddress)
        Public Property sendCopyToEmail As String
        Public Property subject As String
        Public Property emailBody As String
        Public Property emailBodyTokenFree As String
        Public Property isHtml As Boolean
        Public Property postal_message_id As String
        Public Property galdetec_message_id As String
        Public Property preRendered As Boolean
        Public Property customerId As String
        ''' <summary>
        ''' Nullable, so a missing user id stays Nothing instead of defaulting to 0.
        ''' </summary>
        Public Property userRecId As Integer?
        Public Property accountId As Integer
        ''' <summary>
        ''' Nothing in this class keeps sentDate and sendDateUnix in step; each must be set on its
        ''' own.
        ''' </summary>
        Public Property sentDate As DateTime
        Public Property sendDateUnix As Integer
        Public Property templateTypeId As Integer
        Public Property templateType As String
        Public Property templateId As Integer
        Public Property sendInvoices As List(Of InvoiceToSend)
        Public Property attachments As List(Of EmailAttachment)
        Public Property isSingleInvoiceSend As Boolean
        Public Property sendOnlyNew As Boolean
        Public Property gatekeeperJTI As String
        Public Property expiredGatekeeperJTI As String
        Public Property noLog As Boolean
        Public Property testMode As Boolean
        Public Property passwordResetTokenTTLMinutes As Integer

        Public Property sendAsTestToCurrentUser As Boolean = False
        Public Property isCopyToEmail As Boolean = False

        Public Property ProcessNotifications As Boolean = False
        Public Property updateInvoiceSentStatus As Boolean = False
        Public Property custom1 As String
        Public Property custom2 As String
        Public Property custom3 As String
        Public Property beacon_id As String

        ''' <summary>
        ''' The sender, the three recipient lists, sendInvoices and attachments are all created
        ''' here, so reading or adding to them on a new object won't throw.
        ''' </summary>
        Public Sub New()
            emailFrom = New EmailAddress()
            emailToRecipients = New List(Of EmailAddress)()
            emailCcRecipients = New List(Of EmailAddress)()
            emailBccRecipients = New List(Of EmailAddress)()
            sendInvoices = New List(Of InvoiceToSend)()
            attachments = New List(Of EmailAttachment)()
            ' The default is 480 minutes, which is 8 hours (480 / 60); a caller can overwrite it
            ' after construction.
            passwordResetTokenTTLMinutes = 480
        End Sub

    End Class

    Public Class EmailAddress
        Public Property emailAddress As String
        Public Property emailName As String
        ''' <summary>
        ''' Nullable, like Email.userRecId, so an address need not be tied to a user.
        ''' </summary>
        Public Property userRecId As Integer?
        Public Property billingNotifications As Boolean = False
    End Class

    Public Class EmailAttachment
        Public Property fileName As String
        Public Property filesize As Integer
        Public Property contentType As String
        Public Property downloadUrl As String
    End Class

    Public Class EmailInvoiceAttachments
        Public Property invoiceId As String
    End Class


    ''' <summary>
    ''' The SMTP text fields and senderAddress start as empty strings, while fromAddress, fromName
    ''' and domainValidation start as Nothing unless assigned. The port is held as text, not a
    ''' number.
    ''' </summary>
    Public Class AccountSMTPSettings
        Public Property smtpHost As String = ""
        Public Property smtpPort As String = ""
        Public Property smtpTLS As Boolean = False
        Public Property smtpUser As String = ""
        Public Property smtpPass As String = ""
        Public Property fromAddress As String
        Public Property fromName As String
        Public Property senderAddress As String = ""
        Public Property domainValidation As DomainValidation
    End Class

    ''' <summary>
    ''' It has the same fields and defaults as AccountSMTPSettings but no domainValidation.
    ''' </summary>
    Public Class DefaultSMTPSettings
        Public Property smtpHost As String = ""
        Public Property smtpPort As String = ""
        Public Property smtpTLS As Boolean = False
        Public Property smtpUser As String = ""
        Public Property smtpPass As String = ""
        Public Property fromAddress As String
        Public Property fromName As String
        Public Property senderAddress As String = ""
    End Class
End Namespace
