' Data shapes for a Wells Fargo ACH exchange: a token reply, a payment request nesting payer and
' payee bank details, a stored payment profile and an error list. Nested objects in the request
' are created on construction, while the profile's payer is not.
Namespace Integrations.Payments.WellsFargo.ACH
Public Class AuthResponse
    Public Property access_token As String
    Public Property scope As String
    Public Property token_type As String
    Public Property expires_in As Integer
End Class
Public Class PaymentProfile
    Public Property Id As String
    Public Property name As String
    Public Property isDefault As Boolean
    ''' <summary>
    ''' Unlike PaymentRequest, this payer starts as Nothing and must be assigned before its members
    ''' are read.
    ''' </summary>
    Public Property payer As payer
End Class
Public Class PaymentRequest
    Public Property payment_method As String
    Public Property payment_id As String
    Public Property payment_amount As Decimal
    Public Property debit_credit_indicator As String
    Public Property payment_format As String
    Public Property payment_description As String
    ''' <summary>
    ''' Because payer and its bank_information are both built on construction,
    ''' request.payer.bank_information.bank_id can be set straight after New PaymentRequest.
    ''' </summary>
    Public Property payer As payer = New payer
    Public Property payee As payee = New payee
End Class
Public Class payer
    Public Property name As String
    Public Property bank_information As bank_information = New bank_information
End Class
Public Class payee
    Public Property name As String
    Public Property bank_information As bank_information = New bank_information
End Class
Public Class bank_information
    Public Property bank_id As String
    Public Property bank_id_type As String
    Public Property bank_account_number As String
    Public Property bank_account_type As String
End Class
Public Class httpErrors
    ''' <summary>
    ''' Starts as an empty list, so errors.Count is zero rather than a null reference when nothing
    ''' is added.
    ''' </summary>
    Public Property errors As New List(Of httpError)
End Class
Public Class httpError
    Public Property error_code As String
    Public Property description As String
    Public Property api_description_url As String
End Class
End Namespace
