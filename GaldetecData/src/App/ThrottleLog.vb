' Holds one logged request from rate limiting as plain auto-implemented properties, with no logic
' of its own.
Namespace App
    Public Class ThrottleLog
        Public Property recId As Integer
        Public Property clientIp As String
        Public Property clientKey As String
        Public Property endpoint As String
        Public Property logDate As Integer
        Public Property rateLimit As Integer
        Public Property rateLimitPeriod As String
        Public Property requestId As String
        Public Property startPeriod As Integer
        ''' <summary>
        ''' Typed Long, unlike the other counts, so the tally can pass the Integer limit of
        ''' 2,147,483,647.
        ''' </summary>
        Public Property totalRequests As Long
        Public Property accountId As Integer
        Public Property portalCompanyName As String
        Public Property appHost As String
        Public Property userRecId As Integer
        Public Property userTypeId As Integer
        Public Property userEmail As String
        Public Property rawContent As String
    End Class

End Namespace
