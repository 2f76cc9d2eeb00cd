' Adds customer-side fields to the Users user type: customer link, status flags, permissions and
' access entries.
Imports Galdetec.Data.Users

Namespace Customers
Public Class User
    Inherits Galdetec.Data.Users.User
    Public Property customerId As String
    Public Property password As String
    Public Property suspended As Boolean
    ''' <summary>
    ''' Mark user as deleted instead of actually deleting from the database
    ''' </summary>
    Public Property deleted As Boolean
    Public Property userCustomerAccessSearchMeta As String

    Public Property hasTrustedBrowserToken As Boolean

    Public Property billingEmailNotifications As Boolean

    ''' <summary>
    ''' Created inline, so a new User starts with all three permission flags False.
    ''' </summary>
    Public Property permissions As New UserPermissions()

    Public Property isCustomerPrimary As Boolean

    ''' <summary>
    ''' Starts as an empty list, not Nothing.
    ''' </summary>
    Public Property userCustomerAccess As New List(Of UserCustomerAccess)
End Class
End Namespace
