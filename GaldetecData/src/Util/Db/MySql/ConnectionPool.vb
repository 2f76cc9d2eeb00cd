Namespace Util.Db.MySql
    ''' <summary>
    ''' Plain holder for a server's protocol, host and port; nothing here validates or combines
    ''' them.
    ''' </summary>
    Public Class ConnectionPoolCheckServer
        Public Property httpProtocol As String
        Public Property host As String
        Public Property port As Integer
    End Class

    ''' <summary>
    ''' Plain counters with no code linking available, inUse, idle and NumConnections; each stays
    ''' zero until set.
    ''' </summary>
    Public Class ConnectionPoolStats
        ''' <summary>
        ''' Nothing until assigned; no constructor creates it.
        ''' </summary>
        Public Property server As ConnectionPoolCheckServer
        Public Property available As Integer
        Public Property inUse As Integer
        Public Property idle As Integer
        Public Property NumConnections As Integer
    End Class
End Namespace
