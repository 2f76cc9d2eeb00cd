' Nested classes model the JSON body of an accounting webhook, and Newtonsoft.Json binds each
' property through its JsonProperty name. WebhooksData holds the notifications, each pairing a
' realm id with a change event whose Entities list names each changed record.
Namespace Integrations.Accounting.QBO.WebHooks
Public Class WebhooksNotification

#Region "Webhooks Payload Classes"


    Public Class Entities
        <Newtonsoft.Json.JsonProperty("name")> Public Property Name() As String
        <Newtonsoft.Json.JsonProperty("id")> Public Property Id() As String
        <Newtonsoft.Json.JsonProperty("operation")> Public Property Operation() As String
        <Newtonsoft.Json.JsonProperty("lastUpdated")> Public Property LastUpdated() As String
    End Class

    Public Class DataChangeEvents
        <Newtonsoft.Json.JsonProperty("entities")> Public Property Entities() As List(Of Entities)
    End Class

    Public Class EventNotifications
        <Newtonsoft.Json.JsonProperty("realmId")> Public Property RealmId() As String
        ''' <summary>
        ''' The JSON key is dataChangeEvent, so renaming this property leaves binding intact, but
        ''' changing the attribute string breaks it.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("dataChangeEvent")> Public Property DataEvents() As DataChangeEvents
    End Class

    Public Class WebhooksData
        <Newtonsoft.Json.JsonProperty("eventNotifications")> Public Property EventNotifications() As List(Of EventNotifications)
    End Class


#End Region

End Class
End Namespace
