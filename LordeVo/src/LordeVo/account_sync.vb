Imports System.Windows
Imports System.Windows.Media
Imports MaterialDesignThemes.Wpf
Imports Newtonsoft.Json
Imports QBFC14Lib

Namespace LordeVo
''' <summary>
''' Pulls QuickBooks accounts modified since the stored last-sync date, plus accounts deleted since
''' then, in one QBFC message set. It then posts the whole response as JSON to the sync API under
''' the current sync job. Progress is shown through mainWin helpers on the account card's bar, icon,
''' badge and status text. The last_sync entry is advanced here only when nothing changed; uploaded
''' records leave the card marked as pending. In single-sync mode the method opens its own "act" job
''' and starts processing it after a successful upload.
''' </summary>
Module account_sync
    ''' <summary>
    ''' Fetches accounts changed since the last run plus deleted accounts in one request set, converts
    ''' the whole response to JSON and uploads it as part of a sync job.
    ''' </summary>
    Sub sync_accounts()
        Dim last_sync_name As String = "last_sync_act"
        mainWin.setVisPrg(mainWin.actPrg, Visibility.Visible)
        'Current Accounts Sync
        Dim msg As String = "Accounts: Getting changes from QB..."
        mainWin.setMDIconAttr(mainWin.actProcIcon, PackIconKind.CloudRefresh, Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.actProcStatusText, Visibility.Visible, msg, Brushes.Gray)
        WriteLog(msg, False)
        Dim lastSyncDate As Date
        ''Base date
        Dim baseDate As Date = Date.Parse("1980-01-01 00:00:00")
        Dim rtnSyncDate As Date = baseDate

        ' Going back 10 seconds overlaps the previous run so edits near its cut-off are not
        ' missed. The result is clamped to 1980-01-01, not to a months-based window.
        If last_sync.ContainsKey(last_sync_name) Then
            lastSyncDate = last_sync(last_sync_name).AddSeconds(-10)
            If lastSyncDate < baseDate Then lastSyncDate = baseDate
        Else
            ' On the first run, the base date is stored as this key's last sync, so the query asks
            ' for every account modified or deleted since 1980-01-01.
            last_sync.Add(last_sync_name, rtnSyncDate)
            lastSyncDate = rtnSyncDate
        End If
        ' The stamp is taken before the request is sent. Accounts changed while this run fetches
        ' fall after it and are fetched again next time.
        Dim syncDateTime = UnixTime(Now())
        Dim aMsgSetReq As QBFC14Lib.IMsgSetRequest
        aMsgSetReq = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        ' With roeContinue, the deleted-list query at index 1 still runs if the account query
        ' fails.
        aMsgSetReq.Attributes.OnError = QBFC14Lib.ENRqOnError.roeContinue
        ' Index 0 is the account query and index 1 the deleted query.
        Dim aAQ As QBFC14Lib.IAccountQuery = aMsgSetReq.AppendAccountQueryRq()
        Dim ldq As QBFC14Lib.IListDeletedQuery = aMsgSetReq.AppendListDeletedQueryRq()
        With aAQ
            .ORAccountListQuery.AccountListFilter.ActiveStatus.SetValue(ENActiveStatus.asAll)
            .ORAccountListQuery.AccountListFilter.FromModifiedDate.SetValue(lastSyncDate)
        End With
        With ldq
            .ListDelTypeList.Add(ENListDelType.ldtAccount)
            .DeletedDateRangeFilter.FromDeletedDate.SetValue(lastSyncDate)
        End With
        aAQ = Nothing
        ldq = Nothing
        Dim aMsgSetResp As QBFC14Lib.IMsgSetResponse
        Dim aRespList As QBFC14Lib.IResponse
        Dim aQBXML As String
        Dim rtnSyncCnt As Integer = 0
        Dim aActCnt As Integer = 0
        Dim aDelCnt As Integer = 0
        Dim aActList As QBFC14Lib.IAccountRetList
        Dim aDelList As QBFC14Lib.IListDeletedRetList
        Dim dataString As String = ""
        Dim dataSize As Integer = 0

        Try
            aMsgSetResp = SessionManager.DoRequests(aMsgSetReq)
            ' And binds tighter than Or, so this reads as (non-zero code with Error severity) or
            ' code 500. Only the account query's status is checked here.
            If aMsgSetResp.ResponseList.GetAt(0).StatusCode <> 0 And aMsgSetResp.ResponseList.GetAt(0).StatusSeverity = "Error" Or aMsgSetResp.ResponseList.GetAt(0).StatusCode = 500 Then
                WriteLog("Error: " & aMsgSetResp.ResponseList.GetAt(0).StatusMessage, False)
                mainWin.setVisPrg(mainWin.actPrg, Visibility.Hidden)
                Exit Sub
            End If

            ' The whole message set is serialized, so the accounts and the deleted entries travel
            ' in one payload.
            aQBXML = aMsgSetResp.ToXMLString()

            aRespList = aMsgSetResp.ResponseList.GetAt(0)
            aActList = aRespList.Detail

            ' When nothing matches, Detail can be Nothing and Count throws. The count then stays
            ' 0.
            Try
                aActCnt = aActList.Count
            Catch ex As Exception
            End Try

            aRespList = aMsgSetResp.ResponseList.GetAt(1)
            aDelList = aRespList.Detail

            Try
                aDelCnt = aDelList.Count
            Catch ex As Exception
            End Try

            ' For example, 3 changed plus 2 deleted accounts gives 5, which goes on to serialize
            ' and upload.
            rtnSyncCnt = aActCnt + aDelCnt

            If rtnSyncCnt > 0 Then
                Dim doc As New System.Xml.XmlDocument()
                doc.LoadXml(aQBXML)
                dataString = JsonConvert.SerializeXmlNode(doc, Newtonsoft.Json.Formatting.None)

                If aActCnt > 0 Then
                    ' The size is in kilobytes, rounded to a whole number: 5,700 bytes gives about
                    ' 5.57, which rounds to 6. It is only computed when accounts changed, so a
                    ' deletes-only upload sends dataSize=0.
                    dataSize = Math.Round(Text.Encoding.ASCII.GetByteCount(dataString) / 1024, 0)
                    WriteLog("Serialized " & aActCnt & " account records, " & dataSize & " kilobytes.", False)
                Else
                    WriteLog("Serialized " & aDelCnt & " account records.", False)
                End If
            Else
                WriteLog("No records found", False)
            End If
            mainWin.setMDIconAttr(mainWin.actProcIcon, PackIconKind.CloudRefresh, Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.actProcStatusText, Visibility.Visible, "", Brushes.Black)
        Catch ex As Exception
            WriteLog("Error: " & ex.Message, False)
            mainWin.setVisPrg(mainWin.actPrg, Visibility.Hidden)
            Exit Sub
        End Try

        If rtnSyncCnt > 0 Then
            Dim msgTxt As String
            Dim newVis As Visibility
            ' The pending badge is shown only when accounts changed. A deletes-only upload hides
            ' it.
            If aActCnt > 0 Then
                msgTxt = "Uploading data..."
                newVis = Visibility.Visible
            Else
                msgTxt = "Processing deletes..."
                newVis = Visibility.Hidden
            End If
            syncJobTotRecords += rtnSyncCnt
            mainWin.setQBPendingBadge(mainWin.badgeActMods, newVis, aActCnt)
            ' Only a single sync opens a new job. Otherwise the upload joins the syncJob that is
            ' already open.
            If singleSync Then syncJob = getNewSync("act")
            newSyncStarted = False
            mainWin.setMDIconAttr(mainWin.actProcIcon, PackIconKind.ArrowUpBoldCircleOutline, Brushes.Green, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.actProcStatusText, Visibility.Visible, msgTxt, Brushes.Gray)
            ' The pre-query stamp is sent as lastSync, so the server receives the cut-off this run
            ' queried against.
            Dim post_endpoint = syncAPIEndpoint & "qbAccounts?jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & dataSize & "&lastSync=" & syncDateTime & "&recordCount=" & aActCnt & "&delCount=" & aDelCnt
            Dim result As Galdetec.Data.App.PostResult
            result = uploadData(post_endpoint, dataString, "Accounts")
            ' On failure, last_sync is not moved, so the next run retries the same window.
            If result.success = False Then
                mainWin.setMDIconAttr(mainWin.actProcIcon, PackIconKind.ArrowUpBoldCircleOutline, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.actProcStatusText, Visibility.Visible, result.httpStatusResult, Brushes.Red)
                WriteLog(result.errors, False)
            Else
                ' In single sync this is the only element, so processing starts right after its
                ' upload.
                If singleSync Then
                    startJobProcessing(syncJob.jobId)
                End If
                mainWin.setCardBackground(mainWin.cardAct, True)
                mainWin.setQBPendingBadge(mainWin.badgeActMods, Visibility.Visible, aActCnt)
                mainWin.setMDIconAttr(mainWin.actProcIcon, PackIconKind.CloudCheck, Brushes.DarkGreen, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.actProcStatusText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)
            End If
        Else
            newSyncStarted = False
            ' Nothing changed, so the sync time moves forward here.
            setSyncTime(last_sync_name, syncDateTime, Visibility.Hidden)
            ' In a single sync with nothing to upload, the sync controls are restored here.
            ' Autosync restarts if it is enabled but its timer was stopped.
            If singleSync Then
                mainWin.setVisBtn(mainWin.btnCancelSyncJob, Visibility.Hidden)
                mainWin.enableSyncControls()
                If blnAutoSyncEnabled And Not mainWin.autoSyncTimer.IsEnabled Then mainWin.resetAutoSync()
                mainWin.setTextBlockAttr(mainWin.txtNextSync, Visibility.Hidden, "Sync In Progress", Brushes.Red)
            Else
                mainWin.setQBPendingBadge(mainWin.badgeActMods, Visibility.Hidden, aActCnt)
                mainWin.setMDIconAttr(mainWin.actProcIcon, PackIconKind.ArrowUpBoldCircleOutline, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.actProcStatusText, Visibility.Visible, "", Brushes.Red)
                mainWin.setVisPrg(mainWin.actPrg, Visibility.Hidden)
            End If
        End If
        ' Every path that reaches the end hides the bar. The early exits hide it themselves before
        ' returning.
        mainWin.setVisPrg(mainWin.actPrg, Visibility.Hidden)
    End Sub
End Module
End Namespace
