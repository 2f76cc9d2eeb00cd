' Data types for web notifications. Web carries one message with its title, type, display delay,
' close button and position, plus a Permissions record of which user or staff groups it targets.
' Notification pairs a NotifyType with a count.
Imports Newtonsoft.Json

Namespace App.Notifications
Public Class Web

    Public Property messageDate As Integer
    Public Property notifyType As String
    Public Property message As String
    Public Property messageTitle As String
	Public Property delay As Integer
	Public Property closeButton As Boolean
	Public Property positionClass As String
    ''' <summary>
    ''' Built with a fresh Permissions, so a new Web never has a Nothing permission object until
    ''' something assigns over it.
    ''' </summary>
    Public Property messagePermission As New Permissions

End Class

Public Class Permissions
	Public Property userRecId As Integer
	Public Property staffAll As Boolean
	Public Property staffAdminAccess As Boolean
	Public Property staffBillingAccess As Boolean
	Public Property staffCustomerAccess As Boolean

End Class

Public Class Notification
    Public Property notificationType As NotifyType
    Public Property count As Integer

End Class

Public Class NotifyType

    Private Key As String
    ''' <summary>
    ''' The constructor is private, so only code inside NotifyType can create instances. ToString
    ''' hands back the wrapped key unchanged.
    ''' </summary>
    Private Sub New(ByVal newKey As String)
        Me.Key = newKey
    End Sub

    Public Overrides Function ToString() As String
        Return Key
    End Function

End Class
End Namespace
