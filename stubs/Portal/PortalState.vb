' Part of the portal stand-in (the web service of the Windows Forms program's /ws2/synch paths):
' its in-memory state, seeded from a data file (portal.xml) and open to tests.
''' <summary>The service settings check_service.html and syncCheckin.html answer with.</summary>
Public Class PortalService
    Public Version As String = ""
    Public ReleaseDate As String = ""
    Public InstallerFile As String = ""
    Public Notes As String = ""
    Public Message As String = ""
    Public Active As Boolean
    Public MinSyncVersion As String = ""
    Public StableSyncVersion As String = ""
End Class

''' <summary>One portal account and what the sync client has sent for it.</summary>
Public Class PortalAccount
    Public AccountId As String
    Public SyncKey As String
    Public Password As String
    Public DataMonths As Integer = 12
    ''' <summary>Subscription state: always False from the data file; only a test's own code sets it.</summary>
    Public Active As Boolean
    ''' <summary>The notice account_status.html gives while the account is not active.</summary>
    Public Notice As String = "Your subscription is not active."
    ''' <summary>Client settings (last_sync_xxx, last_full_build) as UTC unix seconds.</summary>
    Public Settings As New Dictionary(Of String, Long)
    Public CustomFields As New List(Of CustomField)
    ''' <summary>Records waiting to be added to QuickBooks (getdb.html qt=&lt;dt&gt;_add).</summary>
    Public PendingAdds As New List(Of PendingAdd)
    Public Users As New List(Of PortalUser)
    Public Uploads As New List(Of Upload)
    Public Feedback As New List(Of FeedbackRow)
    Public Balances As New List(Of BalanceUpdate)
    Public CheckinVersion As String
End Class

Public Class CustomField
    Public CustomerId, Key, Value As String
End Class

Public Class PendingAdd
    Public DataType, Id, AddAgg As String
End Class

Public Class PortalUser
    Public Id, Name As String
End Class

''' <summary>One update.html post: the qbXML query answer for one data type.</summary>
Public Class Upload
    Public DataType, Xml As String
End Class

''' <summary>One post_N of update_feedback.html, split at " | ".</summary>
Public Class FeedbackRow
    Public DataType As String
    Public Fields As String()
End Class

''' <summary>One bal_update.html post.</summary>
Public Class BalanceUpdate
    Public Customers, Invoices As String
End Class
