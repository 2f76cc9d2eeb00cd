' Freshping check event data: the state, HTTP status, timing and target response time of a
' monitored check, plus the same details for the check run that most recently started. Nullable
' times and dates can be absent; check_id and response_time default to 0.
Namespace Integrations.Monitoring.Freshping
    Public Class EventData
        Public Property check_state_name As String
        Public Property check_target_response_time As Decimal?
        Public Property recently_started_check_state_name As String
        Public Property check_id As Integer
        Public Property recently_started_check_start_time As Date?
        Public Property http_status_code As String
        Public Property request_start_time As Date?
        Public Property check_name As String
        Public Property recently_started_check_http_status_code As String
        Public Property application_name As String
        Public Property recently_started_check_response_time As Decimal?
        Public Property request_url As String
        Public Property check_computed_target_response_time As Decimal?
        Public Property response_time As Integer
    End Class
End Namespace
