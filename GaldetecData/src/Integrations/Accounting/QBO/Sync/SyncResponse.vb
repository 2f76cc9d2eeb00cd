' Carries a sync result: a count and per-record error messages.
Namespace Integrations.Accounting.QBO.Sync
    Public Class SyncResponse
        ''' <summary>
        ''' Starts the error list empty so callers can add directly.
        ''' </summary>
        Public Sub New()
            syncErrors = New List(Of syncError)
        End Sub

        Public Property rcount As Integer
        Public Property syncErrors As List(Of syncError)
    End Class

    Public Class syncError
        Public Property recordId As String
        Public Property errorMessage As String
    End Class
End Namespace
