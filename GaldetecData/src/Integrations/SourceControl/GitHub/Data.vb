' Plain property classes shaped like GitHub webhook JSON for issue and comment events, with no
' methods or shared state. WebHookPayload sits at the top: its issue, comment, repository and
' sender properties reach every other class here. The user type is reused for the sender, the
' issue and comment authors, and the repository owner. Lowercase, underscored property names match
' the JSON keys directly, so Newtonsoft.Json can bind by name without attributes.
Imports Newtonsoft.Json

Imports System.Collections.Generic

Namespace Integrations.SourceControl.GitHub

    Public Class WebHookPayload
        Public Property action As String
        Public Property issue As Issue
        ''' <summary>
        ''' VB is case-insensitive, so the property and its type share the name comment; the As
        ''' clause still resolves to the comment class.
        ''' </summary>
        Public Property comment As comment
        Public Property repository As repository
        Public Property sender As user
    End Class
    Public Class Issue

        Public Property url As String
        Public Property repository_url As String
        Public Property comments_url As String
        Public Property html_url As String
        Public Property id As Integer
        Public Property node_id As String
        Public Property number As Integer
        Public Property title As String
        Public Property user As user
        Public Property labels As List(Of label)

        Public Property state As String
        Public Property locked As Boolean
        ''' <summary>
        ''' A count of comments, not a collection of comment objects.
        ''' </summary>
        Public Property comments As Integer
        ''' <summary>
        ''' Newtonsoft.Json turns ISO 8601 timestamp strings into DateTime values.
        ''' </summary>
        Public Property created_at As DateTime
        Public Property updated_at As DateTime
        Public Property body As String
    End Class
    Public Class comment
        Public Property url As String
        Public Property html_url As String
        Public Property issue_url As String
        Public Property id As Integer
        Public Property node_id As String
        Public Property user As user
        Public Property created_at As DateTime
        Public Property updated_at As DateTime
        Public Property body As String
    End Class
    Public Class user
        Public Property login As String
        Public Property id As Integer
        Public Property node_id As String
        Public Property avatar_url As String
        Public Property gravatar_id As String
        Public Property url As String
        Public Property html_url As String
        Public Property type As String
        Public Property site_admin As Boolean
    End Class
    Public Class repository
        Public Property id As Integer
        Public Property node_id As String
        Public Property name As String
        Public Property full_name As String
        ''' <summary>
        ''' The brackets are needed because Private is a VB keyword; the property's name is still
        ''' private, so it matches the JSON key.
        ''' </summary>
        Public Property [private] As Boolean
        Public Property owner As user
        Public Property html_url As String
        Public Property description As String
        Public Property fork As Boolean
        Public Property url As String
        Public Property created_at As DateTime
        Public Property updated_at As DateTime
        Public Property pushed_at As DateTime
        Public Property git_url As String
        Public Property ssh_url As String
        Public Property clone_url As String
        Public Property svn_url As String
        Public Property size As Integer
        Public Property language As String
        Public Property has_issues As Boolean
        Public Property has_projects As Boolean
        Public Property has_downloads As Boolean
        Public Property open_issues_count As Integer
        Public Property default_branch As String
    End Class



End Namespace
