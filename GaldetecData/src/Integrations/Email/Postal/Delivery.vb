' Models delivery records from a mail server API, where DeliveryData wraps a status and time
' around a list of Delivery entries.
Namespace Integrations.Email.Postal
Public Class Delivery
    Public Property id As Integer
    Public Property status As String
    Public Property details As String
    Public Property output As String
    Public Property sent_with_ssl As Boolean
    Public Property log_id As String
    Public Property time As [Decimal]
    Public Property timestamp As [Decimal]

End Class

Public Class DeliveryData
    Public Sub New()
        ' A new instance starts with an empty list instead of Nothing.
        data = New List(Of Delivery)()
    End Sub
    Public Property data As List(Of Delivery)
    Public Property status As String
    Public Property time As [Decimal]
End Class
End Namespace
