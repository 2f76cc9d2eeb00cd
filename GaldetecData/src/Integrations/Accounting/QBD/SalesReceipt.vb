' Plain property bag for a sales receipt record with no logic of its own, so every field is set
' and read by callers.
Namespace Integrations.Accounting.QBD
Public Class SalesReceipt
    Public Property id As String
    Public Property customer_id As String
    Public Property customerName As String
    Public Property class_id As String
    Public Property refnum As String
    Public Property sal_agg As String
    Public Property transactionDate As Date
    Public Property dueDate As Date
    Public Property transactionAmount As Double
    ''' <summary>
    ''' added, changed and qbsync are independent flags that default to False; nothing here keeps
    ''' them consistent with each other.
    ''' </summary>
    Public Property added As Boolean
    Public Property changed As Boolean
    Public Property qbsync As Boolean
End Class
End Namespace
