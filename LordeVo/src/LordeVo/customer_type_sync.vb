' Pulls QuickBooks customer types that changed since the last sync, plus customer types deleted
' since then, through one QBFC message set, and uploads them as JSON to the sync API. The start
' time comes from the shared last_sync dictionary, pulled back slightly. The end time is taken
' before the query, so it is either sent with the upload or saved locally when nothing changed.
' Progress, status text and badges on mainWin are updated at each stage, and the singleSync and
' blnAutoSyncEnabled flags decide whether controls and the auto-sync timer are restored on exit.
Imports Newtonsoft.Json
Imports Galdetec.Data
Imports Galdetec.Data.App
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports MahApps.Metro.Controls.Dialogs
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading
Imports QBFC14Lib

Namespace LordeVo
Module customer_type_sync
    Public Sub sync_customer_types()

        Dim last_sync_key = "last_sync_ctp"

        mainWin.setVisPrg(mainWin.ctpPrg, Visibility.Visible)

        Dim s As String = "Customer Types: Getting changes from QB..."
        mainWin.setMDIconAttr(mainWin.ctpProcIcon, MaterialDesignThemes.Wpf.PackIconKind.ArrowDownBoldCircleOutline, Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.ctpProcStatusText, Visibility.Visible, s, Brushes.Gray)
        WriteLog(s, False)

        Dim last_sync_time As DateTime
        Dim arbitrary_past_date As DateTime = DateTime.Parse("1980-01-01 00:00:00")
        Dim arbitrary_past_date_offset As DateTime = arbitrary_past_date

        If last_sync.ContainsKey(last_sync_key) Then
            last_sync_time = last_sync(last_sync_key)
            ' Moving the start back 10 seconds overlaps the previous window, so a record changed
            ' just as the last sync ran is fetched again rather than missed. For example, a stored
            ' 12:00:30 queries from 12:00:20. The result is then clamped so it never falls before
            ' the fixed past date.
            last_sync_time = DateAdd(DateInterval.Second, -10, last_sync_time)
            If last_sync_time < arbitrary_past_date Then
                last_sync_time = arbitrary_past_date
            End If
        Else
            ' A missing key is seeded with the 1980 date, so later runs always find it, and this
            ' run queries from that date.
            last_sync.Add(last_sync_key, arbitrary_past_date_offset)
            last_sync_time = arbitrary_past_date_offset
        End If

        ' This is captured before the request is sent, so a record changed while the query runs
        ' falls inside the next run's window.
        Dim last_sync_unix = UnixTime(Now)

        Dim msgsetRequest As IMsgSetRequest = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        ' With roeContinue, QuickBooks still runs the deleted-list query if the type query fails.
        ' The responses come back in append order, so index 0 is the type query and index 1 is the
        ' deleted query.
        msgsetRequest.Attributes.OnError = ENRqOnError.roeContinue

        Dim CustomerTypeQueryRq As ICustomerTypeQuery
        CustomerTypeQueryRq = msgsetRequest.AppendCustomerTypeQueryRq()
        Dim ListDeletedQueryRq As IListDeletedQuery
        ListDeletedQueryRq = msgsetRequest.AppendListDeletedQueryRq

        With CustomerTypeQueryRq
            .ORListQuery.ListFilter.ActiveStatus.SetValue(ENActiveStatus.asActiveOnly)
            .ORListQuery.ListFilter.FromModifiedDate.SetValue(last_sync_time, False)
        End With

        With ListDeletedQueryRq
            .ListDelTypeList.Add(ENListDelType.ldtCustomerType)
            .DeletedDateRangeFilter.FromDeletedDate.SetValue(last_sync_time, False)
        End With

        CustomerTypeQueryRq = Nothing
        ListDeletedQueryRq = Nothing

        Dim request As String = msgsetRequest.ToXMLString()
        Dim responseMsgSet As IMsgSetResponse
        Dim response As String
        Dim responseStatus As IResponse

        Dim totRecords As Integer = 0
        Dim recCount As Integer = 0
        Dim delCount As Integer = 0
        Dim json As String = ""
        Dim datasize As Integer = 0

        Try

            responseMsgSet = SessionManager.DoRequests(msgsetRequest)

            'check for general error, status, conditions codes: https://help.developer.intuit.com/s/article/000100341
            If (responseMsgSet.ResponseList.GetAt(0).StatusCode <> 0 And responseMsgSet.ResponseList.GetAt(0).StatusSeverity = "Error") Or responseMsgSet.ResponseList.GetAt(0).StatusCode = 500 Then
                'status 1 is "no records found"
                WriteLog("Error: " & responseMsgSet.ResponseList.GetAt(0).StatusMessage, False)

                ' On failure the saved sync time is left untouched, so the next run queries the
                ' same window again. The button lets the user set that time by hand.
                mainWin.setVisBtn(mainWin.btnCtpSetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.ctpPrg, Visibility.Hidden)

                If singleSync Then
                    mainWin.enableSyncControls()
                End If

                If singleSync And blnAutoSyncEnabled Then
                    mainWin.resetAutoSync()
                End If

                Exit Sub
            End If

            response = responseMsgSet.ToXMLString()
            responseStatus = responseMsgSet.ResponseList.GetAt(0)
            Dim customerTypeList As ICustomerTypeRetList = responseStatus.Detail
            Dim listDeletedRetList As IListDeletedRetList

            '======= CUSTOMER TYPES ========
            Try
                ' When nothing matched, Count throws, the exception is swallowed and recCount
                ' stays 0.
                recCount = customerTypeList.Count
            Catch ex As Exception 'count property only returns value if more than 1 result
            End Try

            responseStatus = responseMsgSet.ResponseList.GetAt(1)
            listDeletedRetList = responseStatus.Detail

            '======= DELETED ========
            Try
                delCount = listDeletedRetList.Count
            Catch ex As Exception 'count property only returns value if more than 1 result
            End Try


            ' Both counts decide whether anything is sent. A run that has only deletions still
            ' uploads.
            totRecords = recCount + delCount

            If totRecords > 0 Then
                Dim docJ As New Xml.XmlDocument
                ' The whole response document is converted, so the JSON holds the changed types
                ' and the deletions together.
                docJ.LoadXml(response)
                json = JsonConvert.SerializeXmlNode(docJ, Formatting.None)   'serialize for post to API

                If recCount > 0 Then
                    ' Kilobytes are rounded to an Integer, e.g. 3,600 bytes gives 3.52, which
                    ' becomes 4. Delete-only runs skip this and send dataSize as 0.
                    datasize = Math.Round(System.Text.Encoding.ASCII.GetByteCount(json) / 1024, 0)
                    WriteLog("Serialized " & recCount & " customer type records, " & datasize & " kilobytes.", False)
                Else
                    WriteLog("Serialized " & delCount & " deleted records.", False)
                End If
            Else
                WriteLog("No records found", False)
            End If

            mainWin.setMDIconAttr(mainWin.ctpProcIcon, MaterialDesignThemes.Wpf.PackIconKind.ArrowDownBoldCircleOutline, Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.ctpProcStatusText, Visibility.Visible, "", Brushes.Black)

        Catch ex As Exception
            WriteLog("Error: " & ex.Message, False)
            mainWin.setVisBtn(mainWin.btnCtpSetLastSync, Visibility.Visible)
            mainWin.setVisPrg(mainWin.ctpPrg, Visibility.Hidden)

            If singleSync Then
                mainWin.enableSyncControls()
            End If

            If singleSync And blnAutoSyncEnabled Then
                mainWin.resetAutoSync()
            End If

            Exit Sub
        End Try

        If totRecords > 0 Then
            Dim UploadDataMsg As String
            Dim qbModsVis As Visibility

            If recCount > 0 Then
                UploadDataMsg = "Uploading data..."
                qbModsVis = Visibility.Visible
            Else
                UploadDataMsg = "Processing deletes..."
                qbModsVis = Visibility.Hidden
            End If

            ' Adds to a running total shared with the other syncs in the same job.
            syncJobTotRecords += totRecords

            ' The pending badge shows only when there are changed types. For delete-only runs it
            ' stays hidden.
            mainWin.setQBPendingBadge(mainWin.badgeCtpMods, qbModsVis, recCount)

            If singleSync Then
                ' A single sync gets its own new "ctp" job. Otherwise the syncJob already shared
                ' by the batch is reused, and its jobId goes in the URL.
                syncJob = getNewSync("ctp")
            End If

            newSyncStarted = False

            mainWin.setMDIconAttr(mainWin.ctpProcIcon, MaterialDesignThemes.Wpf.PackIconKind.DatabaseArrowUpOutline, Brushes.Green, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.ctpProcStatusText, Visibility.Visible, UploadDataMsg, Brushes.Gray)

            'push changes to API with json just serialized
            ' Every count and the sync time go in the query string. The body holds only the JSON.
            Dim posturl As String = syncAPIEndpoint & "qbCustomerTypes" & "?jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & datasize & "&lastSync=" & last_sync_unix & "&recordCount=" & recCount & "&delCount=" & delCount
            ' The saved sync time is not updated on this path. The new time travels to the API as
            ' the lastSync parameter.
            Dim response2 As PostResult = uploadData(posturl, json, "Accounts")

            ' On upload failure the HTTP status is shown in red and the local sync time stays as
            ' it was, so the same changes are fetched again on the next run.
            If response2.success = False Then
                mainWin.setMDIconAttr(mainWin.ctpProcIcon, MaterialDesignThemes.Wpf.PackIconKind.DatabaseArrowUpOutline, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.ctpProcStatusText, Visibility.Visible, response2.httpStatusResult, Brushes.Red)
                WriteLog(response2.errors, False)
            Else
                'sync was successful
                'In single sync mode, we expect the LA to push start too soon, so we will call the process API ourselves here

                If singleSync Then startJobProcessing(syncJob.jobId)

                ' Marks the card as synced and leaves "Sync Job Pending..." until job processing
                ' reports back.
                mainWin.setCardBackground(mainWin.cardCtp, True)
                mainWin.setQBPendingBadge(mainWin.badgeCtpMods, qbModsVis, recCount)
                mainWin.setMDIconAttr(mainWin.ctpProcIcon, MaterialDesignThemes.Wpf.PackIconKind.ArrowUpBoldOutline, Brushes.DarkGreen, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.ctpProcStatusText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)
            End If
        Else
            newSyncStarted = False

            ' With no changes and no deletions, nothing is uploaded, so the new time is stored
            ' locally here instead.
            setSyncTime(last_sync_key, last_sync_unix, Visibility.Hidden)

            If singleSync Then
                mainWin.setVisBtn(mainWin.btnCancelSyncJob, Visibility.Hidden)
                mainWin.enableSyncControls()
                ' The timer is reset only when auto-sync is on and the timer is currently stopped,
                ' so a running countdown is not restarted.
                If blnAutoSyncEnabled = True And mainWin.autoSyncTimer.IsEnabled = False Then mainWin.resetAutoSync()
                mainWin.setTextBlockAttr(mainWin.txtNextSync, Visibility.Hidden, "Sync In Progress", Brushes.Red)
            Else
                mainWin.setQBPendingBadge(mainWin.badgeCtpMods, Visibility.Hidden, recCount)
                mainWin.setMDIconAttr(mainWin.ctpProcIcon, MaterialDesignThemes.Wpf.PackIconKind.DatabaseArrowUpOutline, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.ctpProcStatusText, Visibility.Visible, "", Brushes.Red)
                mainWin.setVisPrg(mainWin.ctpPrg, Visibility.Hidden)
            End If
        End If

        ' Every path that reaches the end, uploaded or not, hides the progress bar here.
        mainWin.setVisPrg(mainWin.ctpPrg, Visibility.Hidden)

    End Sub

End Module
End Namespace
