' Holds one invoice record as settable properties with no behaviour of its own; amounts mix Double
' and Decimal, and only paidDate is nullable.
Namespace Integrations.Accounting.QBD
Public Class Invoice
    Public Property invoice_id As String
    Public Property customer_id As String
    Public Property customerName As String

    Public Property class_id As String
    Public Property refnum As String

    Public Property add_agg As String
    Public Property inv_agg As String

    ''' <summary>
    ''' dueDate, transactionDate and modifiedDate start at DateTime.MinValue when unset, while
    ''' paidDate starts as Nothing, so only paidDate can show that no value was given.
    ''' </summary>
    Public Property dueDate As DateTime
    Public Property paidDate As DateTime?
    Public Property transactionDate As DateTime
    Public Property modifiedDate As DateTime

    Public Property PONumber As String
    Public Property memo As String

    ''' <summary>
    ''' These amounts are Double while the discount fields are Decimal; arithmetic mixing them
    ''' widens to Double and loses Decimal's exact precision.
    ''' </summary>
    Public Property appliedAmount As Double
    Public Property balanceRemaining As Double

    Public Property termRef As String
    Public Property termName As String

    Public Property salesOrderId As String
    Public Property salesOrderRefnum As String

    Public Property discount_amount As Decimal

    Public Property discountDays As Integer
    Public Property discountPercent As Decimal
    Public Property dueDays As Integer
    Public Property discountAccount As String
    ''' <summary>
    ''' This date is not derived from discountDays or transactionDate here, so the caller must keep
    ''' them consistent.
    ''' </summary>
    Public Property discountGoodThroughDate As DateTime

    Public Property isPending As Boolean
    Public Property added As Boolean
    Public Property changed As Boolean
    Public Property qbsync As Boolean
End Class
End Namespace
