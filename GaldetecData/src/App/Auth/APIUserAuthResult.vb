' Holds the outcome of an authentication attempt: identity and permission fields on success, or,
' when isError is set, an HTTP status code and message.
Imports System.Net

Namespace App.Auth
Public Class APIUserAuthResult
    Public Property token As String
    Public Property oSession As oSession.Session
    Public Property accountId As Integer
    Public Property appHost As String
    Public Property userRecId As Integer
    Public Property userTypeId As Integer
    Public Property userPermissions As New UserPermissions
    Public Property customerUserPermissions As New Customers.UserPermissions
    Public Property isSuperuser As Boolean
    Public Property isSystemSuperUser As Boolean

    ''' <summary>
    ''' Defaults to False, so a new result reads as success unless a caller sets it.
    ''' </summary>
    Public Property isError As Boolean = False
    Public Property httpErrorStatusCode As HttpStatusCode
    Public Property httpErrorMessage As String

End Class
End Namespace
