' Holds one replica's stats: an id, an interval and named load values.
Namespace Integrations.Monitoring.Crisp
    Public Class MonitorStats

        Property replica_id As String
        Property interval As Integer
        Property load As Dictionary(Of String, Object)


    End Class
End Namespace
