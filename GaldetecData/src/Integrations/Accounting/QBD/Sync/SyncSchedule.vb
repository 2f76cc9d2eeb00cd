' Describes when synchronisation runs. A SyncSchedule holds an active flag, a name, a daily time
' window, and both interval and specific-time settings, with scheduleType naming the mode. A new
' instance starts with its nested objects and list already created, so callers can fill them
' without null checks.
Namespace Integrations.Accounting.QBD.Sync
Public Class SyncSchedule
    Public Property isActive As Boolean
    Public Property scheduleName As String
    Public Property syncTimeRange As SyncTimeRange = New SyncTimeRange()
    ''' <summary>
    ''' StringEnumConverter writes and reads this enum in JSON as its member name instead of a
    ''' number.
    ''' </summary>
    <Newtonsoft.Json.JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))>
    Public Property scheduleType As syncScheduleType
    Public Property intervalSchedule As IntervalSchedule = New IntervalSchedule()
    Public Property specificTimes As List(Of SpecificTimeShedule) = New List(Of SpecificTimeShedule)

End Class

Public Class SpecificTimeShedule
    ''' <summary>
    ''' The time is stored as a string, and no format is enforced here.
    ''' </summary>
    Public Property scheduledTime As String
End Class

Public Class IntervalSchedule
    <Newtonsoft.Json.JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))>
    Public Property intervalType As syncIntervalType
    ''' <summary>
    ''' Int16 limits the interval to at most 32767.
    ''' </summary>
    Public Property interval As Int16
End Class
Public Class SyncTimeRange
    Private m_syncTimeRangeType As syncValidTimeRangeType
    <Newtonsoft.Json.JsonConverter(GetType(Newtonsoft.Json.Converters.StringEnumConverter))>
    Public Property SyncTimeRangeType As syncValidTimeRangeType
        Set(value As syncValidTimeRangeType)
            m_syncTimeRangeType = value
            If m_syncTimeRangeType = syncValidTimeRangeType.allDay Then
                startTime = "00:00"
                endTime = "23:59"
            End If
        End Set
        Get
            Return m_syncTimeRangeType
        End Get
    End Property
    Public Property startTime As String
    Public Property endTime As String
End Class
End Namespace
