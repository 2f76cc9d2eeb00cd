' Stores a placeholder string, with creator and last modifier recorded by id and name, and Integer
' dates.
Namespace App.Accounts.CustomApps

    Public Class Placeholder
        Property value As String
        Property createdById As Integer
        Property createdBy As String
        Property createDate As Integer
        Property modifiedById As Integer
        Property modifiedBy As String
        Property modifiedDate As Integer
    End Class
End Namespace
