' Plain property bag extending PayMethodSettings with Authorize.Net ACH credentials, keeping the
' sb_-prefixed pair apart from the unprefixed one; BankAccount declares no members.
Imports Galdetec.Data.Payments
Namespace Integrations.Payments.AuthorizeNet.ACH
Public Class ACHSettings
    Inherits PayMethodSettings
    Public Property username As String
    Public Property transKey As String
    Public Property sb_username As String
    Public Property sb_transKey As String
    Public Property sealCode As String
End Class
Public Class BankAccount
End Class
End Namespace
