' Flat record of a single email event, with its outcome text fields and two Decimal timing values.
Namespace Emails
Public Class EmailEvent
    Public Property id As Integer
    Public Property status As String
    Public Property details As String
    Public Property output As String
    Public Property sent_with_ssl As Boolean
    Public Property log_id As String
    Public Property time As Decimal
    Public Property timestamp As Decimal
End Class
End Namespace
