' Records one payment gateway exchange: raw request, response and error text, amount, result flag
' and test mode, plus customer, user and payment ids with display names beside them.
Namespace Payments
Public Class GatewayLog
    Public Property Id As Integer
    ''' <summary>
    ''' An integer form of the creation time kept next to createDate; nothing here keeps the two in
    ''' step.
    ''' </summary>
    Public Property intCreateDate As Integer
    Public Property createDate As Date
    Public Property amount As Decimal
    Public Property result As Boolean
    ''' <summary>
    ''' Separate from result, which holds the outcome flag.
    ''' </summary>
    Public Property isResponse As Boolean
    Public Property errorData As String
    Public Property requestData As String
    Public Property responseData As String
    Public Property refnum As String
    Public Property customerId As String
    Public Property customerDisplayName As String
    Public Property paymentTypeId As Integer
    Public Property paymentType As String
    Public Property testMode As Boolean
    ''' <summary>
    ''' Display-oriented text stored with the record, like customerDisplayName and userFullName.
    ''' </summary>
    Public Property paymentTypeFontClass As String
    Public Property userRecId As Integer
    Public Property userFullName As String
    Public Property userTypeId As Integer
    Public Property userType As String
    Public Property paymentId As String
    Public Property paymentRecId As Integer
End Class
End Namespace
