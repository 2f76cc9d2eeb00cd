' Data shapes for a sync exchange with company files. clientConnections lists companyFile entries,
' and a SyncClientRequest carries a request type plus string data. SyncJobNew groups per-element
' syncDataElement records keyed by string. Each element holds counts and an addUpdateProcess tally
' of adds, updates, deletes and error text. The classes hold no logic, and their timestamps are
' Integer values.
Namespace Integrations.Accounting.QBD.Sync


Public Class clientConnections
    Public Property companyFiles As New List(Of companyFile)
End Class
Public Class companyFile
    Public Property guid As String
    Public Property filePath As String
    Public Property companyName As String
    Public Property alwaysConnect As Boolean
    Public Property syncAPIKey As String
    Public Property sessionTicket As String
    Public Property lastAccess As Integer

End Class

Public Class SyncClientRequest
    Public Property id As String
    Public Property dateCreated As Integer
    Public Property requestType As String
    Public Property requestJob As SyncJob
    ''' <summary>
    ''' Defaults to an empty string instead of Nothing, as requestData does, so a new request can be
    ''' read without null checks.
    ''' </summary>
    Public Property inboundType As String = ""
    Public Property requestData As String = ""
End Class
Public Class syncDataElement
    Public Property dataType As String
    Public Property syncStartTime As Integer
    Public Property recvDate As Integer
    Public Property lastSync As Integer
    Public Property recordCount As Integer
    Public Property delCount As Integer
    Public Property recSize As Integer
    Public Property isSingle As Boolean

    ''' <summary>
    ''' Int16 limits this field to -32768 through 32767, a narrower range than
    ''' SyncJobNew.totRecords.
    ''' </summary>
    Public Property totRecords As Int16
    Public Property status As Int16
    ''' <summary>
    ''' Each new syncDataElement gets its own tally object on construction.
    ''' </summary>
    Public Property procResults As New addUpdateProcess
End Class
Public Class addUpdateProcess
    ''' <summary>
    ''' Counters start at zero and errors starts as an empty string, so a fresh tally can be
    ''' incremented directly.
    ''' </summary>
    Public Property adds As Integer = 0
    Public Property updates As Integer = 0
    Public Property deletes As Integer = 0
    Public Property errors As String = ""
End Class


Public Class SyncJobNew
    Public Property Id As String
    Public Property accountId As Integer
    Public Property dateCreated As Integer
    Public Property dateEnded As Integer
    Public Property isSingle As Boolean
    Public Property single_element As String
    Public Property readyToProcess As Boolean
    Public Property totRecords As Integer
    Public Property errorInfo As String
    ''' <summary>
    ''' Keyed by string. Dictionary.Add throws on a duplicate key, while assigning through the
    ''' indexer replaces the existing element.
    ''' </summary>
    Public Property syncDataElements As New Dictionary(Of String, syncDataElement)
End Class

Public Class SerializedDataPayload
    Public Property elementName As String
    Public Property jsonData As String
End Class

Public Class SyncJobUpdate
End Class

End Namespace
