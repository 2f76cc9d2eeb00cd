' Carries one timeline activity as plain properties: who acted, which entity was affected, the
' verb and result, and optionally a second linked entity.
Namespace App.Timeline
    Public Class Entry
        Public Property id As Integer
        Public Property accountId As Integer
        Public Property customerId As String
        Public Property userRecId As Integer
        Public Property userTypeId As TimeLineUserType
        Public Property userFirstName As String
        Public Property userLastName As String
        ''' <summary>
        ''' Stored separately from the first and last names and never computed here, so it matches
        ''' them only if the code that fills the entry keeps them in step.
        ''' </summary>
        Public Property userFullName As String
        Public Property activityDate As Integer
        Public Property EntityTypeId As Integer
        Public Property EntityType As String
        Public Property EntityId As Integer
        Public Property EntityRef As String
        Public Property ActivityVerbId As Integer
        Public Property ActivityVerb As String
        Public Property activityMemo As String
        Public Property activityResult As TimelineActivityResult
        ''' <summary>
        ''' Integer linked fields default to 0 and the reference to Nothing when no linked entity is
        ''' set.
        ''' </summary>
        Public Property linkedEntityId As Integer
        Public Property linkedEntityTypeId As Integer
        Public Property linkedEntityRef As String
        Public Property errorData As String
        Public Property currentPath As String
        Public Property navDestination As String
        Public Property sessionId As Integer
        ''' <summary>
        ''' Kept beside the Integer sessionId; nothing here ties the two together.
        ''' </summary>
        Public Property strSessionId As String
        Public Property ttl As Integer
    End Class


End Namespace
