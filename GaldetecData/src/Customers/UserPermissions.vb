' Three access flags, each explicitly set to False until granted.
Namespace Customers
Public Class UserPermissions
    Public Property adminAccess As Boolean = False
    Public Property billingAccess As Boolean = False
    Public Property ccAccess As Boolean = False
End Class
End Namespace
