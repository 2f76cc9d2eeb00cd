' Carries a token, a trusted-browser token and a verification code together.
Namespace App.GateKeeper
Public Class ValidationRequest
    Public Property token As String
    Public Property trustedBrowserToken As String
    Public Property verifyCode As String
End Class
End Namespace
