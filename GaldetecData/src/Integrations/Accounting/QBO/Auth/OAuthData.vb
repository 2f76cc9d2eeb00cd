' Two data classes for OAuth state: OAuthData carries the full token set, and OAuth2Status carries
' the same fields minus the secrets. Neither has any logic, and nothing here copies values from
' one to the other.
Namespace Integrations.Accounting.QBO.Auth
Public Class OAuthData
    Public Property sandboxMode As Boolean
    Public Property realmId As String
    Public Property accessToken As String
    Public Property refreshToken As String
    ''' <summary>
    ''' Dates and lifetimes are held as Integer, not Date, and no conversion happens here, so every
    ''' caller must agree on their unit.
    ''' </summary>
    Public Property refreshTokenExpireDate As Integer
    Public Property refreshTokenExpiresIn As Integer
    Public Property tokenDate As Integer
    Public Property tokenExpirationDate As Integer
    Public Property tokenExpiresIn As Integer
    Public Property accessTokenSecret As String
    Public Property scopeAccounting As Boolean
    Public Property scopePayments As Boolean
End Class

''' <summary>
''' Mirrors OAuthData without accessToken, refreshToken and accessTokenSecret, adding
''' hasValidRefreshToken.
''' </summary>
Public Class OAuth2Status
    Public Property sandboxMode As Boolean
    Public Property realmId As String
    Public Property refreshTokenExpireDate As Integer
    Public Property refreshTokenExpiresIn As Integer
    Public Property tokenDate As Integer
    Public Property tokenExpirationDate As Integer
    Public Property tokenExpiresIn As Integer
    ''' <summary>
    ''' Assigned by callers; it is not computed from the expiry fields.
    ''' </summary>
    Public Property hasValidRefreshToken As Boolean
    Public Property scopeAccounting As Boolean
    Public Property scopePayments As Boolean
End Class
End Namespace
