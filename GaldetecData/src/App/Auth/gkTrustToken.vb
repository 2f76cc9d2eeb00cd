' Pairs a user's token with Integer creation and last-use times and user agent data.
Namespace App.Auth
Public Class gkTrustToken
    Public Property userRecId As Integer
    Public Property token As String
    Public Property createDate As Integer
    Public Property lastUse As Integer
    Public Property userAgentData As UserAgentData
End Class

End Namespace
