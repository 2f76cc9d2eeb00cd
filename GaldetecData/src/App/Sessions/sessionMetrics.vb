' Carries a snapshot of one session: timing values, the user and account, badge and license
' counts, tour, notification and translation lists, and access flags. Every collection and
' licenseCounts start as fresh instances, so a new snapshot holds no Nothing in them until
' replaced. Timing members are plain Integers whose unit the class does not set.
Imports Galdetec.Data.App.Notifications
Imports Galdetec.Data.App.Accounts
Imports Galdetec.Data.App.Tours.Hopscotch

Namespace App.Sessions
    Public Class sessionMetrics
        Public Property sid As String
        Public Property dateCreated As Integer
        Public Property lastUpdated As Integer
        Public Property lastActivity As Integer
        Public Property expires As Integer
        Public Property expiresIn As Integer
        Public Property expired As Boolean
        Public Property age As Integer
        Public Property userid As String
        Public Property userRecId As Integer
        Public Property userTypeId As Integer
        Public Property accountId As Integer
        Public Property accountingIntegration As String
        Public Property templatesUpdate As Integer
        Public Property homeTimezone As String
        Public Property errorMessage As String
        Public Property debugInfo As String
        Public Property lastCusListUpdate As Integer
        Public Property tours As New List(Of Tour)
        ''' <summary>
        ''' Keys and values are typed as Object, so readers must cast each entry.
        ''' </summary>
        Public Property notifications As New Dictionary(Of Object, Object)
        Public Property translations As New List(Of String)
        Public Property webNotifications As New List(Of Web)
        ''' <summary>
        ''' These counts are stored as text, so any arithmetic needs parsing first.
        ''' </summary>
        Public Property toDoCount As String
        Public Property alertCount As String
        Public Property billingBadgeCount As String
        Public Property suspended As Boolean
        Public Property deleted As Boolean
        Public Property licenseCounts As New LicenseCounts
        Public Property isSuper As Boolean
        'user account permission
        Public Property admin_access As Boolean
        Public Property customer_access As Boolean
        Public Property billing_access As Boolean
        Public Property pay_access As Boolean
        Public Property project_access As Boolean
        Public Property vendor_access As Boolean
        Public Property staff_access As Boolean
    End Class
End Namespace
