' Plain settings holders for an account's status and its accounting-platform choice: Account
' carries suspension and validity flags, and AccountResetRequest carries a requested platform
' change.
Imports Galdetec.Data.Accounting

Namespace App.Accounts
    Public Class Account
        Public Property Id As String
        Public Property whmcsId As Integer
        ''' <summary>
        ''' pastDueDays and suspendOverride are stored values only; this class applies no suspension
        ''' rule.
        ''' </summary>
        Public Property pastDueDays As Integer
        Public Property suspendOverride As Boolean
        Public Property active As Boolean
        Public Property validStatus As Boolean
        Public Property invalidStatusMessage As String
        Public Property accountingIntegration As String

    End Class

    Public Class AccountResetRequest
        Public Property disconnectAccountingPlatform As Boolean
        Public Property convertAccountingPlatform As Boolean
        Public Property newAccountingPlatform As String
    End Class
End Namespace
