' Groups one customer's cards and bank accounts under a profile with its currency, email and
' default source id. Both lists start empty, so a new profile never hands back Nothing for them.
Namespace Payments
Public Class CustomerPaymentProfile
    Public Id As String
    Public customerId As String
    Public payTypeId As Integer
    Public createDate As Date
    Public currencyCode As String
    ''' <summary>
    ''' Only a string; nothing checks that it matches the Id of any card or account held here.
    ''' </summary>
    Public defaultSourceId As String
    Public description As String
    Public email As String
    ' credit cards
    Private _creditCards As New List(Of CreditCard)
    Public Property creditCards As List(Of CreditCard)
        Set(value As List(Of CreditCard))
            ' Stores the caller's list reference, so later changes through either reference are
            ' shared, and assigning Nothing makes the getter return Nothing.
            _creditCards = value
        End Set
        Get
            Return _creditCards
        End Get
    End Property
    ' bank accounts
    Private _bankAccounts As New List(Of BankAccount)
    Public Property bankAccounts As List(Of BankAccount)
        Set(value As List(Of BankAccount))
            _bankAccounts = value
        End Set
        Get
            Return _bankAccounts
        End Get
    End Property
    Public errorMessage As String
End Class
End Namespace
