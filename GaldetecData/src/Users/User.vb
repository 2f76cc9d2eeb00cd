' Base user record shared by account code, holding identity, account context, role flags,
' permissions and login timestamps as plain settable properties.
Imports Galdetec.Data.App.Accounts
Imports Galdetec.Data.App.Auth

Namespace Users
Public Class User
    Public Property Id As Integer
    Public Property accountId As Integer
    Public Property companyName As String
    Public Property accountingIntegration As String
    Public Property portalAppHost As String
    Public Property userTypeId As GALDETECUserType
    Public Property planData As Plan
    Public Property firstName As String
    Public Property middleName As String
    Public Property lastName As String
    ''' <summary>
    ''' Stored separately; nothing here builds it from the name parts.
    ''' </summary>
    Public Property fullName As String
    Public Property email As String
    Public Property isSuperUser As Boolean
    Public Property isSysUser As Boolean
    Public Property isAdmin As Boolean
    ''' <summary>
    ''' No initializer, so Nothing until assigned.
    ''' </summary>
    Public Property userPermissions As UserPermissions
    ''' <summary>
    ''' Set independently of lastLoginDate.
    ''' </summary>
    Public Property lastLoginDateUnix As Integer
    Public Property lastLoginDate As Date
    Public Property lastUpdated As Date
    Public Property profilePhotoURL As String
End Class
End Namespace
