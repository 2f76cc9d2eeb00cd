' Plain data record for a customer credit memo, keeping the amount and a separate creditRemaining
' figure side by side.
Namespace Integrations.Accounting.QBD
Public Class CreditMemo
    Public Property id As String
    Public Property customer_id As String
    Public Property memo As String
    Public Property refnum As String
    Public Property amount As Double
    Public Property creditRemaining As Double
    Public Property crd_date As Date
    Public Property audit_data As String
End Class
End Namespace
