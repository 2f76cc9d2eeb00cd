' StaffUser extends User with status flags and staff permissions; EnableDisableResult groups a
' user id, customer paths, license counts and error text.
Imports Galdetec.Data.App.Accounts
Imports Galdetec.Data.App.Auth
Imports Galdetec.Data.Customers

Namespace Users
Public Class StaffUser
    Inherits User
    Public Property stdName As String
    Public Property suspended As Boolean
    Public Property disabled As Boolean
    ''' <summary>
    ''' Hides User.userPermissions by name; which one is read depends on whether the reference is
    ''' typed StaffUser or User.
    ''' </summary>
    Public Property userPermissions As New staffUserPermissions
End Class

Public Class staffUserPermissions
    Public Property adminAccess As Boolean
    Public Property billingAccess As Boolean
    Public Property customerAccess As Boolean
    Public Property staffAccess As Boolean
    Public Property vendorAccess As Boolean
    Public Property projectAccess As Boolean
End Class

Public Class EnableDisableResult
    Public Property userRecId As Integer
    Public Property customers As List(Of CustomerRecursivePath)
    Public Property errorMessage As String
    ''' <summary>
    ''' Created eagerly; customers stays Nothing until assigned.
    ''' </summary>
    Public Property licenseCounts As New LicenseCounts
End Class

End Namespace
