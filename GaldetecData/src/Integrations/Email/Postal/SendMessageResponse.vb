' Send response with status, time and flags, plus the new message id under data.
Namespace Integrations.Email.Postal
Public Class SendMessageResponse
    Public Property status As String
    Public Property time As [Decimal]
    Public Property flags As String
    Public Property data As SendMessageResponseData
End Class

Public Class SendMessageResponseData
    Public Property message_id As String
End Class
End Namespace
