' Plain data record for a credit applied for a customer, with its date, payment method and amount.
Namespace Integrations.Accounting.QBD
Public Class AppliedCredit
    Public Property credit_id As String
    Public Property trans_date As Date
    Public Property pay_method_id As String
    Public Property customer_id As String
    Public Property amount As Double
    Public Property applied_data As String
End Class
End Namespace
