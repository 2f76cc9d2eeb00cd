' Declares property-only classes with no methods or shared state: identifiers, per-user activity,
' sync client state, connection counts and license usage, where WhosOn and WhosOnSync each nest an
' IPGeo value.
Imports Galdetec.Data.App
Imports Galdetec.Data.Constants
Imports Galdetec.Data.Constants.enums
Imports Newtonsoft.Json

Namespace App.Accounts
    Public Class Staff
        ''' <summary>
        ''' Id is a String while recId is an Integer, so the two cannot be compared without a
        ''' conversion.
        ''' </summary>
        Public Property Id As String
        Public Property recId As Integer
    End Class

    Public Class WhosOn
        Public Property id As Integer
        Public Property customerId As String
        Public Property account_id As Integer
        Public Property integrationType As String
        Public Property accountCompanyName As String
        Public Property userCompanyName As String
        Public Property userName As String
        Public Property lastPage As String
        ''' <summary>
        ''' The time fields are Integers, so each unset one reads 0 rather than Nothing.
        ''' </summary>
        Public Property lastUpdated As Integer
        Public Property lastActivity As Integer
        Public Property dateCreated As Integer
        ''' <summary>
        ''' geo is Nothing until assigned, so code reading its members must check it first.
        ''' </summary>
        Public Property geo As IPGeo
    End Class

    Public Class WhosOnSync
        Public Property account_id As Integer
        Public Property company_name As String
        Public Property lastCheckin As Integer
        Public Property lastSync As Integer
        Public Property lastSyncJobId As String
        Public Property lastSyncStartDate As Integer
        Public Property lastSyncEndDate As Integer
        ''' <summary>
        ''' syncInProgress defaults to False, so an unfilled record reports no sync running.
        ''' </summary>
        Public Property syncInProgress As Boolean
        Public Property lastSyncErrors As String
        Public Property currentBuild As String
        Public Property ipaddress As String
        Public Property geo As IPGeo
        Public Property countryCode As String
        Public Property country As String
    End Class

    Public Class whosOnStats
        Public Property max_connections As Integer
        Public Property threads_connected As Integer
        Public Property users_online As Integer
        Public Property staff_online As Integer
        Public Property customers_online As Integer
        Public Property sync_clients_connected As Integer
    End Class
    Public Class LicenseCounts
        ''' <summary>
        ''' The remaining counts are stored, not computed, so nothing here keeps cusRemaining equal
        ''' to cusAllow minus cusCount; with 10 allowed and 7 used, 3 must be set explicitly.
        ''' </summary>
        Public Property cusCount As Integer
        Public Property cusAllow As Integer
        Public Property cusRemaining As Integer
        Public Property staffCount As Integer
        Public Property staffAllow As Integer
        Public Property staffRemaining As Integer
    End Class
End Namespace
