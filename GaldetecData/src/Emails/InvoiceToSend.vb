' Plain data holder for one invoice row: id, date, reference, balance and two send flags.
Namespace Emails
Public Class InvoiceToSend
    Public Property id As String
    Public Property txnDate As Date
    Public Property refnum As String
    Public Property sent As Boolean
    Public Property balance As Decimal
    Public Property toSend As Boolean

End Class
End Namespace
