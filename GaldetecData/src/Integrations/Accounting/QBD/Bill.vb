' Plain data record for a vendor bill, with its terms, due and transaction dates, amount due and
' paid flag.
Namespace Integrations.Accounting.QBD
Public Class Bill
    Public Property id As String
    Public Property txnNumer As String
    Public Property vendor_id As String
    Public Property refnum As String
    Public Property bill_agg As String
    Public Property term_id As String
    Public Property dueDate As Date
    ''' <summary>
    ''' dateCreated is an Integer, unlike the Date-typed dueDate and transactionDate.
    ''' </summary>
    Public Property dateCreated As Integer
    Public Property transactionDate As Date
    Public Property amountDue As Double
    Public Property isPaid As Boolean
    Public Property memo As String
End Class
End Namespace
