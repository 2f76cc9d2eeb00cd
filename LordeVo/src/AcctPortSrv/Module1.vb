Namespace AcctPortSrv
Module Module1

    ''' <summary>
    ''' Plain holder for one result: each property reads and writes its own private field, with no
    ''' checks or defaults beyond the type's (0 for the integers, Nothing for the strings).
    ''' </summary>
    Public Class jsonResult
        Private m_result_code As Integer
        Private m_error_message As String
        Private m_account_id As Integer
        Private m_key As String
        Private m_min_sync_version As String
        Private m_stable_sync_version As String
        Private m_service_message As String

        Public Property result_code() As Integer
            Get
                Return m_result_code
            End Get
            Set(ByVal value As Integer)
                m_result_code = value
            End Set
        End Property
        Public Property account_id() As Integer
            Get
                Return m_account_id
            End Get
            Set(ByVal value As Integer)
                m_account_id = value
            End Set
        End Property
        Public Property error_message As String
            Get
                Return m_error_message
            End Get
            Set(ByVal value As String)
                m_error_message = value
            End Set
        End Property
        ''' <summary>
        ''' The property is named sync_key, but its backing field is m_key.
        ''' </summary>
        Public Property sync_key As String
            Get
                Return m_key
            End Get
            Set(ByVal value As String)
                m_key = value
            End Set
        End Property
        Public Property min_sync_version As String
            Get
                Return m_min_sync_version
            End Get
            Set(ByVal value As String)
                m_min_sync_version = value
            End Set
        End Property
        Public Property stable_sync_version As String
            Get
                Return m_stable_sync_version
            End Get
            Set(ByVal value As String)
                m_stable_sync_version = value
            End Set
        End Property
        Public Property service_message As String
            Get
                Return m_service_message
            End Get
            Set(ByVal value As String)
                m_service_message = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Treats unixTime as seconds since 1970-01-01 00:00 UTC; fractions count. For example, 86400.5
    ''' gives 1970-01-02 00:00:00.5 UTC before the local conversion.
    ''' </summary>
    Public Function UnixToDateTime(ByVal unixTime As Double) As DateTime
        Dim objDateTime As DateTime = New DateTime(1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Utc)
        objDateTime = objDateTime.AddSeconds(unixTime)
        ' The returned value has Kind Local, so callers see the machine's time zone rather than
        ' UTC.
        objDateTime = objDateTime.ToLocalTime()
        Return objDateTime
    End Function

    Public Function DateTimeToUnixTime(datetime As DateTime) As Long
        ' ToUniversalTime treats an Unspecified Kind as local time and leaves Utc values as they
        ' are.
        Dim sinceEpoch As TimeSpan = datetime.ToUniversalTime() - New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)

        ' CLng rounds to the nearest whole second, with halves going to even, so 2.5 gives 2 and
        ' 3.5 gives 4. It does not truncate.
        Return CLng(sinceEpoch.TotalSeconds)
    End Function

End Module
End Namespace
