' Holds a list of Dropbox entries, each carrying a name, id, revision, size and client and server
' modification times.
Namespace Integrations.Storage.GaldetecDropbox
    Public Class DropboxEntries
        Private m_entries As List(Of DropboxEntry)

        ''' <summary>
        ''' The constructor creates an empty list, so entries is not Nothing unless a caller assigns
        ''' Nothing through the setter.
        ''' </summary>
        Public Sub New()
            m_entries = New Generic.List(Of DropboxEntry)
        End Sub

        Public Property entries As Generic.List(Of DropboxEntry)
            Get
                Return m_entries
            End Get
            Set(value As Generic.List(Of DropboxEntry))
                ' The setter replaces the list reference outright; it does not copy or merge the
                ' items.
                m_entries = value
            End Set
        End Property
    End Class
    Public Class DropboxEntry
        Public Property tag As String
        Public Property name As String
        Public Property id As String
        Public Property client_modified As Date
        Public Property server_modified As Date
        Public Property rev As String
        Public Property size As Long
    End Class
End Namespace
