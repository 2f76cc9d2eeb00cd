' Carries one webhook notification: organization and webhook ids, event type and creation time,
' with details nested in EventData.
Namespace Integrations.Monitoring.Freshping
    Public Class webHookPayload
        Property organization_name As String
        Property webhook_event_id As Integer
        Property organization_id As Integer
        Property webhook_type As String
        Property webhook_event_data As EventData
        Property webhook_id As Integer
        Property webhook_event_created_on As DateTime
    End Class
End Namespace
