' Describes the authentication requirements to check: token, portal and anonymous rules, allowed
' user kinds, and required permissions.
Imports Galdetec.Data.Customers

Namespace App.Auth
Public Class authContext
    Public Property requireSysToken As Boolean
    Public Property portalContextNotRequired As Boolean = False
    Public Property allowAnonymous As Boolean = False
    Public Property usersAllowed As ENAuthUserAllowedType = ENAuthUserAllowedType.all
    ''' <summary>
    ''' Both permission lists start empty rather than Nothing, so callers can add to or loop over
    ''' them directly.
    ''' </summary>
    Public Property requiredUserPermissions As New List(Of ENUserAuthType)

    Public Property requiredCustomerUserPermissions As New List(Of ENCustomerUserAuthType)
    Public Property portalUrl As String = ""
End Class
End Namespace
