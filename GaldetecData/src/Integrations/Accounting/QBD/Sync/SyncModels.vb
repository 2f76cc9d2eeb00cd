' Declares data-only classes for the QBD sync: balance updates, per-element sync settings, service
' status and the check-in result. None of them has methods or constructors, so each property keeps
' its type's default (Nothing for strings, objects and the dictionary, zero for numbers, False for
' flags) until a caller assigns it. CheckIn repeats several Service properties without a shared
' base type, so moving values between the two means copying them one property at a time.
Namespace Integrations.Accounting.QBD.Sync

    ''' <summary>
    ''' Links one record, named by type and id strings, to two Double amounts. Both amounts stay 0.0
    ''' when unset, so an unassigned update reads the same as a real zero balance.
    ''' </summary>
    Public Class BalUpdate

        Public Property recordType() As String
        Public Property recordId() As String
        Public Property balance As Double
        Public Property totalBalance As Double

    End Class


    Public Class DataElement

        Public Property name() As String
        Public Property description() As String
        Public Property descriptionPlural() As String
        Public Property isTransaction() As Boolean
        Public Property hasInbound() As Boolean
        Public Property inboundAdds() As Integer
        Public Property inboundUpdates() As Integer
        Public Property isEnabled() As Boolean
        ''' <summary>
        ''' This is an Integer rather than a Date, the same type as the values in CheckIn.syncTimes,
        ''' and it is 0 until assigned.
        ''' </summary>
        Public Property lastSyncTime() As Integer

    End Class


    Public Class Service

        Public Property currentServerVersion() As String
        Public Property currentServerReleaseDate() As Date
        Public Property qbSyncActive() As Boolean
        Public Property qbSyncPaused() As Boolean
        Public Property qbSyncPausedTitle() As String
        Public Property qbSyncPausedContent() As String
        Public Property qbSyncStatusMessage() As String


        Public Property serviceActive() As Boolean
        Public Property serviceNotes() As String
        Public Property serviceMessage() As String

        Public Property currentInstallerFile() As String

    End Class

    ''' <summary>
    ''' Holds the check-in outcome, the sync pause state, the current job, one on/off switch per
    ''' record kind and add/update counts per record kind.
    ''' </summary>
    Public Class CheckIn

        Public Property resultCode() As Integer
        Public Property minSyncVersion() As String
        Public Property stableSyncVersion() As String
        Public Property serviceMessage() As String
        Public Property errorMessage() As String

        Public Property qbSyncActive() As Boolean
        Public Property qbSyncPaused() As Boolean
        Public Property qbSyncPausedTitle() As String
        Public Property qbSyncPausedContent() As String
        Public Property qbSyncStatusMessage() As String

        Public Property currentServerVersion() As String
        Public Property currentServerReleaseDate() As Date
        Public Property currentInstallerFile() As String

        Public Property companyName() As String

        Public Property currentSyncJob() As SyncJob
        ''' <summary>
        ''' This stays Nothing until assigned, so check it before reading; indexing it with a
        ''' missing key throws KeyNotFoundException.
        ''' </summary>
        Public Property syncTimes() As Dictionary(Of String, Integer)

        ''' <summary>
        ''' Int16 limits this to 32767, and converting a larger value into it raises
        ''' OverflowException.
        ''' </summary>
        Public Property data_months() As Int16
        Public Property batchCount() As Integer
        ''' <summary>
        ''' Every kind's flag defaults to False, so a kind is off unless it is set explicitly.
        ''' </summary>
        Public Property syncCUS() As Boolean
        Public Property syncEMP() As Boolean
        Public Property syncPAY() As Boolean
        Public Property syncINV() As Boolean
        Public Property syncSAL() As Boolean
        Public Property syncCRD() As Boolean
        Public Property syncJRN() As Boolean
        Public Property syncORD() As Boolean
        Public Property syncBIL() As Boolean

        ''' <summary>
        ''' Counts come in add/update pairs, but their kinds (for example ven and chk) differ from
        ''' the sync flags above, so the two lists do not match one to one.
        ''' </summary>
        Public Property cusAddCount() As Integer
        Public Property cusUpdateCount() As Integer
        Public Property venAddCount() As Integer
        Public Property venUpdateCount() As Integer
        Public Property empAddCount() As Integer
        Public Property empUpdateCount() As Integer
        Public Property payAddCount() As Integer
        Public Property payUpdateCount() As Integer
        Public Property invAddCount() As Integer
        Public Property invUpdateCount() As Integer
        Public Property crdAddCount() As Integer
        Public Property crdUpdateCount() As Integer
        Public Property chkAddCount() As Integer
        Public Property chkUpdateCount() As Integer

    End Class

End Namespace
