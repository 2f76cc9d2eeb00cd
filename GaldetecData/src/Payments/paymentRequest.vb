Namespace Payments
    ''' <summary>
    ''' Holds card and bank fields side by side, and nothing here checks which set is filled or that
    ''' they match payTypeId.
    ''' </summary>
    Public Class Request
        Public Property id As String
        Public Property payTypeId As Integer

        Public Property currency As String

        Public Property customerId As String
        Public Property userRecId As Integer
        Public Property userTypeId As Integer

        '** Customer and Payment Profile IDs are determined by each payment processor. Each processor manages its own respective billing information (Customer/Payment profile IDs).
        Public Property cusProfileId As String
        Public Property cusPayProfileId As String

        Public Property cardNum As String
        Public Property cardType As String
        Public Property cardCode As String
        Public Property cardExpMo As String
        Public Property cardExpYear As String
        ''' <summary>
        ''' Set independently of cardExpMo and cardExpYear; nothing in this class keeps the three
        ''' consistent.
        ''' </summary>
        Public Property cardExp As String

        Public Property firstName As String
        Public Property lastName As String
        Public Property billingAddress As String
        Public Property billingAddress2 As String
        Public Property city As String
        Public Property region As String
        Public Property postalCode As String
        Public Property country As String
        Public Property nameOnCard As String
        Public Property phone As String

        Public Property memo As String ' Public note
        Public Property payNotes As String ' Private note

        Public Property bankAccountHolderName As String
        Public Property routingNumber As String
        Public Property accountNumber As String
        Public Property bankName As String
        Public Property bankCity As String
        Public Property bankState As String
        Public Property checkNumber As String

        Public Property qbPayMethodId As String
        ''' <summary>
        ''' Left unset, this is DateTime.MinValue, and the Decimal amounts below are 0.
        ''' </summary>
        Public Property payDate As DateTime
        '** Total Payment amount.
        Public Property payAmount As Decimal
        Public Property feeType As String
        '** Total Credit Card Fee amount. Any processing fees added to the initial payment amount, and charged to the customer.
        Public Property feeAmount As Decimal
        ''' <summary>
        ''' Starts as an empty list on every new Request, so lines can be added without a null
        ''' check; assigning Nothing still replaces it.
        ''' </summary>
        Public Property paymentLines As New List(Of PaymentItem)
    End Class

    ''' <summary>
    ''' One line of a payment, tied to a single transaction through txnId.
    ''' </summary>
    Public Class PaymentItem
        Public Property txnId As String
        Public Property txnRef As String
        Public Property txnType As String

        '** Payment (line) item amount
        Public Property payAmount As Decimal

        '** Amount of any early pay discount when applicable. This discount is deducted from the invoice amount.
        Public Property discountAmount As Decimal

        Public Property discountAccountId As String
    End Class
End Namespace
