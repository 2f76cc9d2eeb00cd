' Holds one stored file's metadata as plain settable properties with no behaviour; several string
' fields default to empty and the uploader id to zero, so unset values read as blanks rather than
' Nothing.
Namespace Storage

Public Class StorageFile

    Public Property galdetecId As Integer
    Public Property platform As String
    Public Property platformId As String
    Public Property filename As String
    Public Property fileNote As String = ""
    ''' <summary>
    ''' Int64 so sizes above the Integer range fit.
    ''' </summary>
    Public Property fileSize As Int64
    Public Property fileType As String
    Public Property fileIcon As String
    Public Property application As String
    Public Property docDate As Date
    ''' <summary>
    ''' Set independently of dateCreated.
    ''' </summary>
    Public Property dateCreatedUnix As Integer
    Public Property dateCreated As Date
    Public Property lastModified As Date
    Public Property uploaderUserId As Integer = 0
    Public Property uploaderName As String = ""
    Public Property uploaderUserType As String = ""
    Public Property showOnDashboard As Boolean = False
    Public Property visibleToCustomer As Boolean
    Public Property downloadUrl As String = ""
    Public Property thumbnailurl As String = ""

End Class

End Namespace
