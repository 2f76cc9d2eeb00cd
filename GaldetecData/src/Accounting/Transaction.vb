' Plain data holders for accounting records, with no behavior beyond property storage and one
' constructor. Transaction carries one ledger entry. It often holds the same date in three forms
' (DateTime, a Unix-style Integer and text), alongside customer, payment-category and
' invoice-balance fields and a list of CustomerRecursivePath entries. TransactionParent, Invoice
' and Transaction2 are smaller shapes: a customer at a sub-level, an invoice id and refnum pair,
' and a simplified transaction row.
Imports Galdetec.Data.Customers

Namespace Accounting
    Public Class Transaction
        Public Property Id As Integer
        Public Property trans_type As String
        ''' <summary>
        ''' trans_date_real, trans_date_unix and trans_date express one date in three forms; nothing
        ''' here keeps them in step, so whoever sets one must set the others.
        ''' </summary>
        Public Property trans_date_real As DateTime
        Public Property trans_date_unix As Integer
        Public Property trans_date As String
        ''' <summary>
        ''' Nullable, so Nothing can mean no ship date, unlike the other DateTime properties, which
        ''' default to DateTime.MinValue when unset.
        ''' </summary>
        Public Property ship_date As DateTime?
        Public Property fob As String
        Public Property dateCreated As DateTime
        Public Property dateCreatedUnix As Integer
        Public Property due_date As String
        Public Property due_date_real As DateTime
        Public Property due_date_unix As Integer
        ''' <summary>
        ''' isPastDue, pastDueAging and pastDueTier are stored as given; no logic in this class
        ''' derives them from due_date_real.
        ''' </summary>
        Public Property isPastDue As Boolean
        Public Property pastDueAging As Integer
        Public Property pastDueTier As Integer
        Public Property transAmount As Decimal
        Public Property runningBalance As Decimal
        Public Property className As String
        Public Property trans_detail As String
        Public Property refnum As String
        Public Property memo As String
        Public Property PONumber As String
        'Payment Category info
        Public Property payMethod As String
        Public Property payTypeCategoryId As Integer
        Public Property payTypeCategory As String
        Public Property payTypeCategoryFAFontClass As String
        Public Property project As String
        Public Property customerId As String
        Public Property parentCustomerId As String
        Public Property customerDisplayName As String
        Public Property customerParentDisplayName As String
        Public Property companyLogoUrl As String
        Public Property isCustomerEnabled As Boolean
        Public Property isProject As Boolean
        'Invoice payment info
        Public Property transBal As String
        ''' <summary>
        ''' transBal holds the balance as text while transactionBalance holds it as Decimal; they
        ''' are separate fields with no conversion between them.
        ''' </summary>
        Public Property transactionBalance As Decimal
        Public Property transId As String
        Public Property isPaid As Boolean
        Public Property isVoided As Boolean
        Public Property isSent As Boolean
        Public Property sentDate As DateTime
        Public Property custom1 As String
        Public Property custom2 As String
        Public Property custom3 As String
        Public Property custom4 As String
        Public Property custom5 As String

        ''' <summary>
        ''' Starts as an empty list so callers can add entries without a null check; it is Nothing
        ''' only if explicitly assigned so.
        ''' </summary>
        Public Property customers As New List(Of CustomerRecursivePath)
    End Class

    Public Class TransactionParent
        Public Property subLevel As Short
        Public Property customerId As String
        Public Property customerDisplayName
        Public Property logoUrl As String
        Public Property enabled As Boolean
    End Class

    Public Class Invoice
        Public Property Id As String
        Public Property refnum As String
        ''' <summary>
        ''' Not set by the constructor, so it stays 0 until assigned.
        ''' </summary>
        Public Property recId As Integer

        ''' <summary>
        ''' The only constructor, so every Invoice must be created with an id and a refnum.
        ''' </summary>
        Public Sub New(id As String, refnum As String)
            Me.Id = id
            Me.refnum = refnum
        End Sub
    End Class

    Public Class Transaction2
        Public Property trans_date As Date
        Public Property trans_type As String
        Public Property due_date As Date
        Public Property cssClass As String
        Public Property refnum As String
        Public Property desc As String
        Public Property cusRef As String
        ''' <summary>
        ''' amount and transBal are Double here, not the Decimal used in Transaction, so binary
        ''' rounding can apply.
        ''' </summary>
        Public Property amount As Double
        Public Property transBal As Double
        Public Property trans_id As String
    End Class
End Namespace
