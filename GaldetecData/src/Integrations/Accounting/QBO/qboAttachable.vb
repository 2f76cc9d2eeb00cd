' Data holder for one attachment's file metadata and download links, with no logic.
Namespace Integrations.Accounting.QBO
Public Class qboAttachable
    Public Property fileName As String
    ''' <summary>
    ''' createDate is an Integer and createDateString is a separate string; nothing here keeps them
    ''' in step.
    ''' </summary>
    Public Property createDate As Integer
    Public Property createDateString As String
    Public Property tempDownloadUri As String
    Public Property thumbNailTempURI As String
    Public Property Note As String
    Public Property size As Integer
    Public Property contentType As String
    Public Property includeOnSend As Boolean
End Class
End Namespace
