' Defines a queued automation task whose latency is measured against its queue time, plus a
' schedule record with an enabled flag, cron string and latency limit.
Namespace App.Accounts.Automation

    Public Class AutomationTask
        Property accountId As Integer
        Property taskName As String
        Property maxLatenySeconds As Integer
        Property queueTime As Integer


        '// unix time of queued item
        Function queueLatency(ByVal unixtime As Integer) As Integer
            ' Example: queued at 1000 and checked at 1030 returns 30; an earlier check time gives
            ' a negative result.
            Return unixtime - queueTime
        End Function

        ''' <summary>
        ''' A limit of zero or less turns the check off. With queueTime 1000 and limit 60, unixtime
        ''' 1061 gives 61, so True, and 1060 gives False.
        ''' </summary>
        Function maxQueueLatencyExceeded(ByVal unixtime As Integer) As Boolean
            If maxLatenySeconds > 0 Then
                If unixtime - queueTime > maxLatenySeconds Then
                    Return True
                End If
                Return False
            End If
            Return False
        End Function

    End Class


    Public Class ScheduledAccountSummary

        Property enabled As Boolean
        Property cronSchedule As String
        Property maxLatencySeconds As Integer

    End Class

End Namespace
