' Plain property containers describe a payment, the items it is applied to, and the offline card
' or bank details captured with it, with no logic linking one field to another.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq


Namespace Accounting.Payments
    Public Class Payment
        Public Property Id As String
        Public Property payTypeId As Integer
        Public Property payTypeCategoryId As Integer
        Public Property payTypeCategory As String
        Public Property payTypeCategoryFAFontClass As String
        Public Property customerId As String
        Public Property customerName As String
        ''' <summary>
        ''' Because this is a Newtonsoft JArray, this class does not fix the shape of its contents.
        ''' It has no initializer, so it is Nothing until assigned.
        ''' </summary>
        Public Property customer_path As JArray
        Public Property archived As Boolean
        Public Property archivedTag As String
        Public Property ARAccountId As String


        Public Property refnum As String

        Public Property gatewayRefnum As String
        Public Property gatewayId As String
        Public Property gatewayStatus As String
        Public Property transactionId As String
        Public Property memo As String
        Public Property notes As String

        Public Property amount As Decimal
        Public Property currency As App.currency_definition
        Public Property discountAmount As Decimal
        Public Property transFeeAmount As Decimal
        Public Property transFeeQBAccount As String


        Public Property payMethodId As String
        Public Property payMethodName As String
        Public Property payMethodFontClass As String
        Public Property payMethodBrandLogo As String

        Public Property payReferenceLabel As String
        ''' <summary>
        ''' payDate is a Date, while transDate and dateCreated are Integer, so these values cannot
        ''' be assigned to one another without a conversion.
        ''' </summary>
        Public Property payDate As Date
        Public Property transDate As Integer

        ''' <summary>
        ''' Stored on its own; nothing here recalculates it from amount or from the sums in
        ''' paymentItems.
        ''' </summary>
        Public Property unusedAmount As Decimal

        ''' <summary>
        ''' The New initializer means a freshly constructed Payment starts with an empty list rather
        ''' than Nothing, so items can be added without a null check.
        ''' </summary>
        Public Property paymentItems As New List(Of PaymentItem)

        Public Property added As Boolean
        Public Property changed As Boolean
        Public Property pending As Boolean
        Public Property userRecId As Integer
        Public Property userTypeId As Integer
        Public Property submittedBy As String

        ''' <summary>
        ''' Both this object and bankAccountInfo are created up front, so each exists on every new
        ''' Payment with all of its fields starting as Nothing.
        ''' </summary>
        Public Property offlineCard As New OfflineCardInfo
        Public Property bankAccountInfo As New BankAccountInfo
        Public Property dateCreated As Integer

    End Class


    ''' <summary>
    ''' Each instance is one application of the payment. applyToType is free text and is not checked
    ''' against any fixed set here.
    ''' </summary>
    Public Class PaymentItem
        Public Property applyToType As String


        Public Property applyToId As String
        Public Property applyToRefnum As String

        Public Property amount As Decimal
        Public Property discountAmount As Decimal
        ''' <summary>
        ''' Kept as a stored value, not derived from amount and discountAmount.
        ''' </summary>
        Public Property balanceRemaining As Decimal


    End Class


    Public Class OfflineCardInfo
        Public Property cardNum As String
        Public Property cardNumMask As String
        Public Property expdate As String
        Public Property cvv As String
        Public Property nameOnCard As String
        Public Property address1 As String
        Public Property address2 As String
        Public Property city As String
        Public Property state As String
        Public Property postalCode As String
        Public Property country As String
        Public Property phone As String
    End Class

    ''' <summary>
    ''' Every field is a String, so leading zeros in account and routing numbers are preserved.
    ''' </summary>
    Public Class BankAccountInfo
        Public Property BankName As String
        Public Property AccountName As String
        Public Property AccountNumber As String
        Public Property RoutingNumber As String

    End Class
End Namespace
