' QuickBooks Payments error shapes: a list of errors, each with code, type, message and info link.
Namespace Integrations.Payments.QBPayments
    Public Class qbpError
        Public Property code As String
        Public Property type As String
        Public Property message As String
        Public Property infoLink As String
    End Class

    Public Class qbpErrorList
        ''' <summary>
        ''' Nothing until assigned, since the list isn't created here.
        ''' </summary>
        Public Property errors As List(Of qbpError)
    End Class
End Namespace
