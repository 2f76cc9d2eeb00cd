' Plain holder of a dashboard user's identity and display fields; fullName is stored as its own
' value, not computed from the name parts.
Namespace Customers
Public Class DashboardUserData
    Public Property userRecId As Integer
    Public Property email As String
    Public Property firstName As String
    Public Property lastName As String
    Public Property fullName As String
    Public Property profilePhotoURL As String
End Class
End Namespace
