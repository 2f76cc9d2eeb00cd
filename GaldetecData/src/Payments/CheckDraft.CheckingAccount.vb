' Holds one checking account used to print check drafts: bank and routing details, payor text
' printed on the check, and the check number sequence.
Option Strict On
Option Explicit On

Namespace Payments
    Public Class CheckDraftCheckingAccount
        Public Property Id As String
        Public accountName As String
        Public Property bankName As String
        Public Property bankCity As String
        Public Property bankState As String
        Public Property routingNumber As String
        ''' <summary>
        ''' Masked and unmasked copies are stored as separate strings, so updating one does not
        ''' update the other.
        ''' </summary>
        Public Property routingNumberMasked As String
        Public Property accountNumber As String
        Public Property accountNumberMasked As String
        Public Property payorCheckName As String
        Public Property payorCheckAddressLine1 As String
        Public Property payorCheckAddressLine2 As String
        Public Property payorCheckAddressLine3 As String
        Public Property payorCheckPhone As String
        ''' <summary>
        ''' Stored as text, so the next check number must be parsed before it can be incremented.
        ''' </summary>
        Public Property lastCheckNumber As String
        ''' <summary>
        ''' Nothing here stops several accounts from being marked as default.
        ''' </summary>
        Public Property isDefault As Boolean
        Public Property disabled As Boolean

    End Class
End Namespace
