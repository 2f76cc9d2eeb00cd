' Types for a deployment notification, in which DeployHQPost pairs a Payload with a signature
' string. Payload nests the target servers, the project, and the file changes. Property names copy
' the incoming lowercase and snake_case keys so that a deserializer matching by name can fill them
' without attributes.
Namespace Integrations.DeployBots.DeployHQ
Public Class DeployHQPost
    Public Property payload As Payload
    Public Property signature As String
End Class

Public Class Payload
    Public Property identifier As String
    Public Property servers As List(Of Server)
    Public Property project As Project
    Public Property branch As String
    ''' <summary>
    ''' Each string key maps to a File holding separate changed and removed path lists.
    ''' </summary>
    Public Property files As Dictionary(Of String, File)
    Public Property deployer As String
    Public Property status As String

End Class

Public Class Server
    Public Property id As String
    Public Property identifier As String
    Public Property name As String
    Public Property protocol_type As String
    Public Property server_path As String
    Public Property last_revision As String
    Public Property preferred_branch As String
    Public Property branch As String
End Class

Public Class Project
    Public Property name As String
    Public Property permalink As String
End Class

Public Class HostingService
    Public Property name As String
    Public Property url As String
    Public Property tree_url As String
    Public Property commits_url As String
End Class

''' <summary>
''' Inside this namespace the name File resolves to this class, which Payload.files relies on.
''' </summary>
Public Class File
    Public Property changed As List(Of String)
    Public Property removed As List(Of String)
End Class
End Namespace
