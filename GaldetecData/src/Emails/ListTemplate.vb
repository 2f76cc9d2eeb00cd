' Plain data classes for email templates, their merge fields and a rendered subject and body. They
' hold no logic of their own.
Namespace Emails
Public Class Template

    Public Property Id As Integer
    Public Property templateTypeId As Integer
    Public Property templateName As String
    Public Property subject As String
    Public Property body As String
    Public Property isStandard As Boolean
    Public Property isActive As Boolean
    Public Property sortOrder As Integer
    Public Property createdById As Integer
    Public Property createdByName As String
    ''' <summary>
    ''' Initialized to an empty list, so a freshly constructed Template starts with no merge fields
    ''' rather than Nothing.
    ''' </summary>
    Public Property mergeFields As New List(Of emailTemplateMergeField)
    ''' <summary>
    ''' Both dates are stored as Integer, not Date, unlike txnDate in InvoiceToSend.
    ''' </summary>
    Public Property createDate As Integer
    Public Property modifiedDate As Integer
    Public Property hideFromEditor As Boolean
End Class

Public Class emailTemplateMergeField
    Public Property fieldName As String
    Public Property fieldPlaceholder As String

End Class

Public Class renderedEmail
    Public Property subject As String
    Public Property body As String
    Public Property allowInvoiceAttachments As Boolean
End Class
End Namespace
