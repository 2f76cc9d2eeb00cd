' Data shapes for QuickBooks Payments ACH (bank account) payments. Settings adds one storage flag
' to the shared payment-method settings. BankAccountAdd is what gets sent to add an account, and
' BankAccount is what comes back for a stored account. Debit describes a charge against an account
' by token or by stored account, and ECheck holds the resulting transaction with its status and
' authorization code.
Namespace Integrations.Payments.QBPayments.ACH
    Public Class Settings
        Inherits Global.Galdetec.Data.Payments.PayMethodSettings
        ''' <summary>
        ''' A public field, not a property like the other members of these models.
        ''' </summary>
        Public storeAccounts As Boolean
    End Class

    Public Class BankAccountAdd
        ''' <summary>
        ''' Holds the real value behind the String-typed default property, so it reads "False" until
        ''' something is set.
        ''' </summary>
        Private _default As Boolean

        Public Property name As String = ""
        Public Property routingNumber As String
        Public Property accountNumber As String
        Public Property accountType As String
        Public Property phone As String
        Public Property country As String
        Public Property bankCode As String
        ''' <summary>
        ''' Passes through CBool and CStr, so "1" sets True and reads back as "True". Text that
        ''' CBool can't convert throws InvalidCastException in the setter.
        ''' </summary>
        Public Property [default] As String
            Get
                Return CStr(_default)
            End Get
            Set(value As String)
                _default = CBool(value)
            End Set
        End Property
    End Class
    Public Class BankAccount
        'ACH
        Public Property id As String
        Public Property name As String = ""
        Public Property routingNumber As String
        Public Property accountNumber As String
        Public Property bankName As String
        Public Property accountType As String
        Public Property phone As String
        ''' <summary>
        ''' Both default and isDefault exist as separate Booleans, and neither is derived from the
        ''' other.
        ''' </summary>
        Public Property [default] As Boolean
        Public Property isDefault As Boolean
        Public Property country As String
        Public Property bankCode As String
        Public Property created As String
        Public Property updated As String
    End Class
    Public Class Debit
        ''' <summary>
        ''' Decimal here, while the card models use Double for amounts.
        ''' </summary>
        Public Property amount As Decimal
        Public Property token As String
        Public Property bankAccountOnFile As String
        Public Property paymentMode As String
        Public Property checkNumber As String
        Public Property description As String
    End Class
    Public Class ECheck
        'ACH
        Public Property id As String
        Public Property created As String
        Public Property authCode As String
        Public Property status As String
        Public Property amount As Decimal
        Public Property token As String
        Public Property paymentMode As String
        Public Property description As String
        Public Property checkNumber As String
    End Class
End Namespace
