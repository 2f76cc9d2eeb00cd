' Defines plain data holders with no behavior of their own: an outcome of a post, a session
' heartbeat, a geolocation record, and sync results in a nested Sync namespace. A SyncResponse
' pairs a record count with a list of syncError entries, each giving a record ID and a message.
Imports Newtonsoft.Json
Imports Galdetec.Data.App.Notifications

Namespace App
    Public Class PostResult
        Public Property success As Boolean
        ''' <summary>
        ''' Errors are kept as one string rather than a list.
        ''' </summary>
        Public Property errors As String
        Public Property httpStatusResult As String
    End Class

    Public Class UIHeartBeat
        Public Property sid As String
        Public Property expired As Boolean
        Public Property expires As Integer
        Public Property lifeRemaining As Integer
        Public Property sessionAge As Integer
        Public Property sessionError As String
    End Class

    Public Class Freegeoip
        Public Property ip As String
        Public Property country_code As String
        Public Property country_name As String
        Public Property region_code As String
        Public Property region_name As String
        Public Property city As String
        Public Property zip_code As String
        Public Property time_zone As String
        ''' <summary>
        ''' Decimal rather than Double stores the coordinates as exact base-ten values.
        ''' </summary>
        Public Property latitude As Decimal
        Public Property longitude As Decimal
        Public Property metro_code As Integer
    End Class

    Namespace Sync
        Public Class SyncResponse
            Public Property rcount As Integer
            ''' <summary>
            ''' Starts as an empty list, so callers can add errors to a new response without first
            ''' checking for Nothing.
            ''' </summary>
            Public Property syncErrors As New List(Of syncError)
        End Class
        Public Class syncError
            Public Property recordId As String
            Public Property errorMessage As String
        End Class
    End Namespace
End Namespace
