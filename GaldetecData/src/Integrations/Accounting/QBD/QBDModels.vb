Namespace Integrations.Accounting.QBD
    ''' <summary>
    ''' Holds one journal line as plain auto-properties with no validation or defaults set here, so
    ''' every field must be filled by the code that builds it.
    ''' </summary>
    Public Class JournalEntry
        Public Property Id As String
        ''' <summary>
        ''' 'db' or 'cr'
        ''' </summary>
        Public Property dbcr As String
        Public Property parent_customer_id As String
        Public Property entity_id As String
        Public Property entity_name As String
        Public Property qbAccountId As String
        Public Property qbAccountName As String
        Public Property refnum As String
        Public Property memo As String
        ''' <summary>
        ''' Double, while Payment.transFeeAmount is Decimal; VB widens Decimal to Double implicitly,
        ''' but assigning a Double result to a Decimal needs CDec under Option Strict On.
        ''' </summary>
        Public Property amount As Double
        Public Property jrnDate As DateTime

    End Class

End Namespace
Namespace Integrations.Accounting.QBD.Payments
    ''' <summary>
    ''' Groups one payment with the applications listed in paymentsApplications; unset properties
    ''' keep VB defaults, so amounts start at 0 and dates at DateTime.MinValue.
    ''' </summary>
    Public Class Payment
        Public Property id As String
        Public Property add_agg As String
        Public Property xml As String
        ''' <summary>
        ''' Integrated payment type id
        ''' </summary>
        Public Property pay_type_id As String
        Public Property customer_id As String
        Public Property ARAccount_id As String
        Public Property refnum As String
        Public Property transaction_id As String
        Public Property memo As String
        Public Property amount As Double
        Public Property discount_amount As Double
        ''' <summary>
        ''' Usually the name of the payment type, QB name for payment type
        ''' </summary>
        Public Property paymethod_id As String
        Public Property paymethod_name As String
        ''' <summary>
        ''' Payment date
        ''' </summary>
        Public Property pay_date As DateTime
        ''' <summary>
        ''' Integer, unlike pay_date, which is DateTime, so the two dates are not interchangeable
        ''' without a conversion that this class does not supply.
        ''' </summary>
        Public Property transactionDate As Integer
        Public Property unused_amount As Double
        ''' <summary>
        ''' True for ACH payment
        ''' </summary>
        Public Property pending As Boolean
        Public Property pay_notes As String
        Public Property user_type_id As Integer
        Public Property userid As String
        Public Property dateCreated As Integer
        Public Property transFeeAmount As Decimal
        Public Property transFeeQBAccount As String
        ''' <summary>
        ''' Starts as Nothing, so assign a new List before calling Add or reading Count.
        ''' </summary>
        Public Property paymentsApplications As List(Of PaymentApplication)

        ''' <summary>
        ''' Both flags start False until set.
        ''' </summary>
        Public Property added As Boolean
        Public Property changed As Boolean
    End Class
    ''' <summary>
    ''' Each instance is one element of Payment.paymentsApplications and carries no reference back
    ''' to its payment.
    ''' </summary>
    Public Class PaymentApplication
        Public Property appliedToTransactionType As String
        Public Property appliedToTxnId As String
        Public Property appliedToRefNumber As String
        Public Property appliedToAmount As Double
        Public Property appliedToDiscountAmount As Double
        Public Property appliedToBalanceRemaining As Double

    End Class
End Namespace
Namespace Integrations.Accounting.QBD
    Public Class PaymentMethod

        Public Property id As String
        Public Property editSequence As String

        ''' <summary>
        ''' An unset DateTime equals DateTime.MinValue and cannot be told apart from a real minimum
        ''' timestamp.
        ''' </summary>
        Public Property timeCreated As DateTime

        Public Property timeModified As DateTime

        Public Property isActive As Boolean

        Public Property paymentMethodName As String

        ''' <summary>
        ''' Defaults to 0 when not set.
        ''' </summary>
        Public Property paymentMethodType As Integer
    End Class
    ''' <summary>
    ''' ord_agg holds '|'-delimited keys: for example "A|B".Split("|"c) yields two keys, while an
    ''' empty string yields one empty element, not zero.
    ''' </summary>
    Public Class SalesOrder
        Public Property id As String
        Public Property customer_id As String
        Public Property customerName As String
        Public Property class_id As String
        Public Property refnum As String
        Public Property PONumber As String
        ''' <summary>
        ''' String with '|' delimeted Item Key
        ''' </summary>
        Public Property ord_agg As String
        Public Property transactionDate As DateTime
        Public Property isManuallyClosed As Boolean
        Public Property isFullyInvoices As Boolean
        Public Property totalAmount As Double
    End Class
End Namespace
