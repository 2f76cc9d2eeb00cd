' Pairs an email address with a type label kept as text.
Namespace Emails
Public Class EmailAddressWithType
    Sub New()
    End Sub

    Sub New(emailAddress As String, emailType As EmailAddressType)
        Me.emailAddress = emailAddress
        ' Stores the enum member's name, so EmailAddressType.work becomes the string "work".
        Me.AddressType = emailType.ToString()
    End Sub

    Public Property emailAddress As String
    Public Property AddressType As String
    Public Enum EmailAddressType
        work
        personal
        support
        corporate
    End Enum
End Class
End Namespace
