Imports Galdetec.Data.App
Imports Galdetec.Data.App.GateKeeper
Imports Newtonsoft.Json.Linq
Namespace Emails
    Public Class LogEntry

        Property Id As Integer

        ''' <summary>
        ''' GALDETEC Message Id
        ''' </summary>
        Property galdetec_message_id As String

        ''' <summary>
        ''' Postal Message Id - Postal Message Id (added via webhook after successful delivery)
        ''' </summary>
        Property postal_message_id As String

        Property recipientEmail As String

        ''' <summary>
        ''' User rec id of user email sent to - message UserTypeId determines what User table to search
        ''' </summary>
        Property userRecId As Integer

        Property userTypeId As Integer

        ''' <summary>
        ''' From User table
        ''' </summary>
        Property recipientFirstName As String

        ''' <summary>
        ''' From User table
        ''' </summary>
        Property recipientLastName As String

        ''' <summary>
        ''' From User table
        ''' </summary>
        Property recipientprofilePhotoURL As String

        ''' <summary>
        ''' Email of System user sending email
        ''' </summary>
        Property senderEmail As String

        Property customers As JArray
        Property customerId As String
        Property customerDisplayName As String

        ''' <summary>
        ''' Inject email dynamic content values before saving
        ''' </summary>
        Property subject As String

        ''' <summary>
        ''' Stores final html body of email that was sent
        ''' </summary>
        Property body As String

        Property sentDate As Date
        ''' <summary>
        ''' Integer, so the largest value this can hold is 2,147,483,647.
        ''' </summary>
        Property sentDateUnix As Integer
        ''' <summary>
        ''' Defaults to False and hold_expiry defaults to 0 when an entry is created.
        ''' </summary>
        Property failed As Boolean = False
        Property errors As String
        Property status As String
        Property hold_expiry As Decimal = 0
        ''' <summary>
        ''' No initializer, so attachments is Nothing until assigned; check before iterating.
        ''' </summary>
        Property attachments As List(Of EmailAttachment)
        Property size As Integer
        ''' <summary>
        ''' Created with the entry, so gatekeeperData is not Nothing unless something assigns
        ''' Nothing to it.
        ''' </summary>
        Property gatekeeperData As New GateKeeper.Claim

        ''' <summary>
        ''' Email recipient opened email
        ''' </summary>
        Property opened As Boolean

        ''' <summary>
        ''' Date of email open
        ''' </summary>
        Property openedDate As Integer

        ''' <summary>
        ''' No initializer, so this stays Nothing until set.
        ''' </summary>
        Property openerAgentData As UserAgentData


    End Class
End Namespace
