' Fetches QB journal entries changed since the last recorded journal sync, together with journal
' entries deleted since then. Both are sent in one request set, the combined response is
' serialized to JSON, and the result is posted to the sync API. The earliest start is data_months
' before now. When the start sits exactly on that floor, journals are filtered by transaction date
' rather than by modified date. Results are read by position, so the journal query must stay first
' and the deleted query second. Shared state includes last_sync, syncJob, syncJobTotRecords,
' singleSync and mainWin, as in the item sync.
Imports QBFC14Lib
Imports System.Xml
Imports Newtonsoft.Json
Imports System.Text
Imports System.Windows
Imports System.Windows.Media
Imports MaterialDesignThemes.Wpf

Namespace LordeVo
Module journal_sync
    Public Sub sync_journals()
        Dim strDataType As String = "last_sync_jrn"

        mainWin.setVisPrg(mainWin.jrnPrg, Visibility.Visible)

        Dim strStatus As String = "Journal Entries: Getting changes from QB..."

        mainWin.setMDIconAttr(mainWin.jrnProcIcon, CType(75, PackIconKind), Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.jrnProcStatusText, Visibility.Visible, strStatus, Brushes.Gray)

        WriteLog(strStatus, False)

        Dim lastSync As DateTime
        ' For example, with data_months at 12 the floor is twelve months before now, at the
        ' current time of day.
        Dim defaultSync As Date = DateAdd(DateInterval.Month, data_months * -1, Now)
        Dim defaultLastSync As DateTime = defaultSync
        Dim filterByTxnDate As Boolean = False

        If last_sync.ContainsKey(strDataType) Then

            lastSync = last_sync.Item(strDataType)
            'Don't forget to back up the last query time by 10 seconds
            lastSync = DateAdd(DateInterval.Second, -10, lastSync)
            ' A stored time that is too old, including one within 10 seconds of the floor, is
            ' clamped to the floor.
            If lastSync < defaultSync Then lastSync = defaultSync

        Else
            'Create the record and add it to the last_sync dictionary
            last_sync.Add(strDataType, defaultLastSync)
            lastSync = defaultLastSync
        End If

        ' True on the first run and whenever clamping put the start exactly on the floor. In that
        ' case, journals dated from the floor onward are fetched regardless of when they were
        ' edited.
        If lastSync = defaultLastSync Then filterByTxnDate = True

        ' Unix time taken before querying, so changes made while this runs fall after the next
        ' start point.
        Dim nowDate As Integer = UnixTime(Now)

        Dim requestSet As IMsgSetRequest = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        ' roeContinue lets the deleted-transaction request still run if the journal query reports
        ' an error.
        requestSet.Attributes.OnError = ENRqOnError.roeContinue

        Dim QBJrnRequest As IJournalEntryQuery = requestSet.AppendJournalEntryQueryRq()
        ' Appended after the journal query, which makes it response index 1 below.
        Dim QBDelJrnRequest As ITxnDeletedQuery = requestSet.AppendTxnDeletedQueryRq

        With QBJrnRequest
            If filterByTxnDate = False Then
                .ORTxnQuery.TxnFilter.ORDateRangeFilter.ModifiedDateRangeFilter.FromModifiedDate.SetValue(lastSync, False)
            Else
                ' FromTxnDate takes only a date, so in this mode the time of day of the start
                ' point is not used.
                .ORTxnQuery.TxnFilter.ORDateRangeFilter.TxnDateRangeFilter.ORTxnDateRangeFilter.TxnDateFilter.FromTxnDate.SetValue(lastSync)
            End If


            ' Line items are included so each journal entry's debit and credit lines are part of
            ' the upload.
            .IncludeLineItems.SetValue(True)
        End With

        With QBDelJrnRequest
            .TxnDelTypeList.Add(ENTxnDelType.tdtJournalEntry)
            ' Deletions are always filtered by the start time, even when journals use the
            ' transaction-date filter.
            .DeletedDateRangeFilter.FromDeletedDate.SetValue(lastSync, False)
        End With

        QBJrnRequest = Nothing
        QBDelJrnRequest = Nothing

        'Debug XML
        Dim strRequestXML As String = requestSet.ToXMLString()

        Dim strResponseJSON As String = ""

        Dim qbSyncResponse As IMsgSetResponse
        Dim qbSyncResponseXML As String

        Dim rsRequest As IResponse

        Dim jrnEntryCount As Integer = 0
        Dim modCount As Integer = 0
        Dim delCount As Integer = 0
        Dim intDataSize As Integer = 0


        Try
            qbSyncResponse = SessionManager.DoRequests(requestSet)

            ' Only the journal response's status is checked here; the deleted-transaction response
            ' is not checked before its count is read.
            If (qbSyncResponse.ResponseList.GetAt(0).StatusCode <> 0 And qbSyncResponse.ResponseList.GetAt(0).StatusSeverity = "Error") _
                 Or qbSyncResponse.ResponseList.GetAt(0).StatusCode = 500 Then
                WriteLog("Error: " & qbSyncResponse.ResponseList.GetAt(0).StatusMessage, False)

                ' Shown on this error path and on the exception path below.
                mainWin.setVisBtn(mainWin.btnJrnSetLastSync, Visibility.Visible)

                mainWin.setVisPrg(mainWin.jrnPrg, Visibility.Hidden)

                If singleSync = True Then
                    mainWin.enableSyncControls()
                End If

                'Restart the auto-sync time if it's enabled
                If singleSync = True And blnAutoSyncEnabled = True Then
                    mainWin.resetAutoSync()
                End If

                Exit Sub
            End If

            qbSyncResponseXML = qbSyncResponse.ToXMLString

            '*********************** JOURNAL ENTRIES ***********************
            rsRequest = qbSyncResponse.ResponseList.GetAt(0)
            Dim retJrnList As IJournalEntryRetList = rsRequest.Detail
            Try
                ' Detail can be Nothing when nothing matched, and Count then throws. The exception
                ' is swallowed, leaving the count at 0.
                modCount = retJrnList.Count
            Catch ex As Exception
                'No journal entries fetched
            End Try

            '*********************** DELETED JOURNAL ENTRIES ***********************
            rsRequest = qbSyncResponse.ResponseList.GetAt(1)
            Dim deletedJrnList As ITxnDeletedRetList = rsRequest.Detail
            Try
                delCount = deletedJrnList.Count
            Catch ex As Exception
                'No deleted journal entries fetched
            End Try

            ' For example, 3 modified entries and 2 deletions give 5, so the upload runs even when
            ' only deletions were found.
            jrnEntryCount = modCount + delCount

            '*********************** PROCESS RESPONSES ***********************
            If jrnEntryCount > 0 Then
                Dim xmlResponse As New XmlDocument()
                xmlResponse.LoadXml(qbSyncResponseXML)

                ' The JSON holds both responses, so deletions reach the API in the same payload as
                ' modified entries.
                strResponseJSON = JsonConvert.SerializeXmlNode(xmlResponse, Newtonsoft.Json.Formatting.None)

                If modCount > 0 Then
                    ' Size is computed only when modified entries exist; a deletes-only upload
                    ' posts a dataSize of 0.
                    intDataSize = Math.Round(Encoding.ASCII.GetByteCount(strResponseJSON) / 1024, 0)
                    WriteLog("Serialized " & modCount & " journal records, " & intDataSize & " kilobytes.", False)
                Else
                    WriteLog("Serialized " & delCount & " deleted records.", False)
                End If
            Else
                WriteLog("No records found", False)
            End If

            mainWin.setMDIconAttr(mainWin.jrnProcIcon, CType(75, PackIconKind), Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.jrnProcStatusText, Visibility.Visible, "", Brushes.Black)
        Catch exErr As Exception
            WriteLog("Error: " & exErr.Message, False)
            mainWin.setVisBtn(mainWin.btnJrnSetLastSync, Visibility.Visible)
            mainWin.setVisPrg(mainWin.jrnPrg, Visibility.Hidden)
            If singleSync = True Then
                mainWin.enableSyncControls()
            End If
            'Restart the auto-sync time if it's enabled
            If singleSync = True And blnAutoSyncEnabled = True Then
                mainWin.resetAutoSync()
            End If
            Exit Sub
        End Try

        If jrnEntryCount > 0 Then
            Dim strImportStatus As String
            Dim uploadStateVis As Visibility

            ' With only deletions, the status reads "Processing deletes..." and the pending badge
            ' stays hidden.
            If modCount > 0 Then
                strImportStatus = "Uploading data..."
                uploadStateVis = Visibility.Visible
            Else
                strImportStatus = "Processing deletes..."
                uploadStateVis = Visibility.Hidden
            End If

            ' Adds modified and deleted entries together to the job-wide total.
            syncJobTotRecords += jrnEntryCount
            mainWin.setQBPendingBadge(mainWin.badgeJrnMods, uploadStateVis, modCount)

            'Only create a new One-to-One sync job object if no job has begun
            If singleSync = True Then
                ' A multi-type run keeps the syncJob it already has, so journals post under the
                ' shared jobId.
                syncJob = getNewSync("jrn")
            End If

            newSyncStarted = False

            'Start process upload
            mainWin.setMDIconAttr(mainWin.jrnProcIcon, PackIconKind.CloudUpload, Brushes.Green, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.jrnProcStatusText, Visibility.Visible, strImportStatus, Brushes.Gray)

            ' recordCount carries modified entries and delCount carries deletions separately, so
            ' the API can tell them apart.
            Dim strPostURL As String = syncAPIEndpoint & "qbJournalEntries?jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & intDataSize &
                "&lastSync=" & nowDate & "&recordCount=" & modCount & "&delCount=" & delCount
            Dim objResult As Galdetec.Data.App.PostResult = uploadData(strPostURL, strResponseJSON, "Journal Entries")

            ' On failure, no sync time is stored here, so the next run starts again from the same
            ' last_sync value.
            If objResult.success = False Then
                mainWin.setMDIconAttr(mainWin.jrnProcIcon, PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.jrnProcStatusText, Visibility.Visible, objResult.httpStatusResult, Brushes.Red)

                WriteLog(objResult.errors, False)
            Else
                'Start the sync job processing
                If singleSync Then
                    startJobProcessing(syncJob.jobId)
                End If

                mainWin.setCardBackground(mainWin.cardJrn, True)
                ' Repeats the pending-badge update with the same visibility rule, so a
                ' deletes-only sync still shows no badge.
                mainWin.setQBPendingBadge(mainWin.badgeJrnMods, uploadStateVis, modCount)

                mainWin.setMDIconAttr(mainWin.jrnProcIcon, PackIconKind.CloudUploadOutline, Brushes.DarkGreen, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.jrnProcStatusText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)
            End If

        Else

            newSyncStarted = False
            ' No modified or deleted entries were found, so the pre-query time is saved directly
            ' as the journal sync time.
            Call setSyncTime(strDataType, nowDate, Visibility.Hidden)

            'Restore the sync button if the manual sync was run
            If singleSync Then
                mainWin.setVisBtn(mainWin.btnCancelSyncJob, Visibility.Hidden)

                mainWin.enableSyncControls()

                'Account for long running syncs and restart the auto sync timer if it's stopped
                If blnAutoSyncEnabled And mainWin.autoSyncTimer.IsEnabled = False Then mainWin.resetAutoSync()
                mainWin.setTextBlockAttr(mainWin.txtNextSync, Visibility.Hidden, "Sync In Progress", Brushes.Red)

            Else
                mainWin.setQBPendingBadge(mainWin.badgeJrnMods, Visibility.Hidden, modCount)

                mainWin.setMDIconAttr(mainWin.jrnProcIcon, PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.jrnProcStatusText, Visibility.Visible, "", Brushes.Red)

                mainWin.setVisPrg(mainWin.jrnPrg, Visibility.Hidden)
            End If

        End If

        ' Clears the journal progress bar on every path that did not exit early.
        mainWin.setVisPrg(mainWin.jrnPrg, Visibility.Hidden)

    End Sub

End Module
End Namespace
