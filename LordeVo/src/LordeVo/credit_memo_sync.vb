' Pulls credit memo changes from QuickBooks and uploads them to the sync API. It follows the same
' stages as the class sync, but the lookback is limited to a recent window. The start date comes
' from the shared last_sync dictionary and is clamped to data_months months before now. When the
' start sits exactly at that limit, memos are selected by transaction date instead of modification
' date. A deleted-transaction query for credit memos rides in the same message set; both responses
' are checked before the combined XML is converted to JSON and posted.
Imports System.Windows
Imports System.Windows.Media
Imports MaterialDesignThemes.Wpf
Imports Newtonsoft.Json
Imports QBFC14Lib

Namespace LordeVo
Module credit_memo_sync
    Sub sync_credit_memos()
        Dim last_sync_name As String = "last_sync_crd"
        mainWin.setVisPrg(mainWin.crdPrg, Visibility.Visible)
        'Current Credit Memos Sync
        Dim msg As String = "Credit Memos: Getting changes from QB..."
        mainWin.setMDIconAttr(mainWin.crdProcIcon, PackIconKind.CloudRefresh, Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.crdProcStatusText, Visibility.Visible, msg, Brushes.Gray)
        WriteLog(msg, False)
        Dim lastSyncDate As Date
        Dim useDeepSync = False
        ' The base date moves with the clock: with data_months of 6 it is six months before now,
        ' so the oldest memo that can be fetched moves forward on every run.
        Dim baseDate As Date = DateAdd(DateInterval.Month, -data_months, Now())
        Dim rtnSyncDate As Date = baseDate

        ' The stored time is moved back 10 seconds to overlap the previous run, and it never goes
        ' earlier than the base date.
        If last_sync.ContainsKey(last_sync_name) Then
            lastSyncDate = last_sync(last_sync_name).AddSeconds(-10)
            If lastSyncDate < baseDate Then lastSyncDate = baseDate
        Else
            last_sync.Add(last_sync_name, rtnSyncDate)
            lastSyncDate = rtnSyncDate
        End If

        ' Deep sync applies on a first run and whenever the stored time was clamped, because both
        ' leave the start exactly equal to the base date. For example, with data_months of 6, a
        ' stored time six months and one day old is clamped and so triggers it.
        If lastSyncDate = rtnSyncDate Then useDeepSync = True

        ' Taken before the request is sent. It goes to the API as lastSync and, when nothing
        ' changed, is saved through setSyncTime.
        Dim syncDateTime = UnixTime(Now())

        Dim cMsgSetReq As QBFC14Lib.IMsgSetRequest
        cMsgSetReq = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        ''Qb SDK Tells us these attributes improve performance:
        cMsgSetReq.Attributes.OnError = QBFC14Lib.ENRqOnError.roeContinue
        ' Index 0 of the response answers the credit memo query and index 1 the deleted query,
        ' matching append order.
        Dim cCQ As QBFC14Lib.ICreditMemoQuery = cMsgSetReq.AppendCreditMemoQueryRq()
        Dim tdq As QBFC14Lib.ITxnDeletedQuery = cMsgSetReq.AppendTxnDeletedQueryRq()
        With cCQ
            ' A normal run selects memos modified since the start; a deep sync selects memos whose
            ' transaction date falls from the start onward.
            If Not useDeepSync Then
                .ORTxnQuery.TxnFilter.ORDateRangeFilter.ModifiedDateRangeFilter.FromModifiedDate.SetValue(lastSyncDate)
            Else
                .ORTxnQuery.TxnFilter.ORDateRangeFilter.TxnDateRangeFilter.ORTxnDateRangeFilter.TxnDateFilter.FromTxnDate.SetValue(lastSyncDate)
            End If
            ' Line items are requested so each memo is uploaded together with its lines.
            .IncludeLineItems.SetValue(True)
        End With
        With tdq
            .TxnDelTypeList.Add(ENTxnDelType.tdtCreditMemo)
            ' Deletions are always filtered by the start date, in both normal and deep sync.
            .DeletedDateRangeFilter.FromDeletedDate.SetValue(lastSyncDate)
        End With
        cCQ = Nothing
        tdq = Nothing
        Dim sync_cur_req As String
        sync_cur_req = cMsgSetReq.ToXMLString()
        Dim cMsgSetResp As QBFC14Lib.IMsgSetResponse
        Dim cRespList As QBFC14Lib.IResponse
        Dim cQBXML As String
        Dim rtnSyncCnt As Integer = 0
        Dim cCrdCnt As Integer = 0
        Dim cDelCnt As Integer = 0
        Dim cCrdList As QBFC14Lib.ICreditMemoRetList
        Dim cDelList As QBFC14Lib.ITxnDeletedRetList
        Dim dataString As String = ""
        Dim dataSize As Integer = 0
        Try
            cMsgSetResp = SessionManager.DoRequests(cMsgSetReq)
            ' Each part is parsed as (non-zero and Error) or 500, because And binds tighter than
            ' Or. Both the credit memo and the deleted query responses are checked.
            If cMsgSetResp.ResponseList.GetAt(0).StatusCode <> 0 And cMsgSetResp.ResponseList.GetAt(0).StatusSeverity = "Error" Or cMsgSetResp.ResponseList.GetAt(0).StatusCode = 500 Or
            cMsgSetResp.ResponseList.GetAt(1).StatusCode <> 0 And cMsgSetResp.ResponseList.GetAt(1).StatusSeverity = "Error" Or cMsgSetResp.ResponseList.GetAt(1).StatusCode = 500 Then
                ' The logged message comes from the credit memo response, even when only the
                ' deleted query matched the test.
                WriteLog("Error: " & cMsgSetResp.ResponseList.GetAt(0).StatusMessage, False)
                ' This error path and the exception path below both show the set-last-sync button
                ' and re-enable the sync controls.
                mainWin.setVisBtn(mainWin.btnCrdSetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.crdPrg, Visibility.Hidden)
                ' In a single sync the controls come back, and if auto sync is on its timer is
                ' reset.
                If singleSync Then mainWin.enableSyncControls()
                If singleSync And blnAutoSyncEnabled Then mainWin.resetAutoSync()
                Exit Sub
            End If
            cQBXML = cMsgSetResp.ToXMLString()
            cRespList = cMsgSetResp.ResponseList.GetAt(0)
            cCrdList = cRespList.Detail

            ' When a query returns no list, reading Count throws; the exception is swallowed and
            ' the count stays 0.
            Try
                cCrdCnt = cCrdList.Count
            Catch ex As Exception
            End Try

            cRespList = cMsgSetResp.ResponseList.GetAt(1)
            cDelList = cRespList.Detail

            Try
                cDelCnt = cDelList.Count
            Catch ex As Exception
            End Try

            rtnSyncCnt = cCrdCnt + cDelCnt

            ' The JSON string holds both responses and is built only when at least one record came
            ' back.
            If rtnSyncCnt > 0 Then
                Dim doc As New System.Xml.XmlDocument()
                doc.LoadXml(cQBXML)
                dataString = JsonConvert.SerializeXmlNode(doc, Newtonsoft.Json.Formatting.None)
                If cCrdCnt > 0 Then
                    ' Size in whole kilobytes: 5,000 ASCII characters give 4.88, stored as 5. In a
                    ' deletes-only batch this is skipped, so dataSize stays 0 in the upload query
                    ' string.
                    dataSize = Math.Round(Text.Encoding.ASCII.GetByteCount(dataString) / 1024, 0)
                    WriteLog("Serialized " & cCrdCnt & " credit memo records, " & dataSize & " kilobytes.", False)
                Else
                    WriteLog("Serialized " & cDelCnt & " deleted records.", False)
                End If

            Else
                WriteLog("No records found", False)
            End If
            mainWin.setMDIconAttr(mainWin.crdProcIcon, PackIconKind.CloudRefresh, Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.crdProcStatusText, Visibility.Visible, "", Brushes.Black)
        Catch ex As Exception
            WriteLog("Error: " & ex.Message, False)
            mainWin.setVisBtn(mainWin.btnCrdSetLastSync, Visibility.Visible)
            mainWin.setVisPrg(mainWin.crdPrg, Visibility.Hidden)
            If singleSync Then mainWin.enableSyncControls()
            If singleSync And blnAutoSyncEnabled Then mainWin.resetAutoSync()
            Exit Sub
        End Try

        If rtnSyncCnt > 0 Then
            Dim msgTxt As String
            Dim newVis As Visibility
            If cCrdCnt > 0 Then
                msgTxt = "Uploading data..."
                newVis = Visibility.Visible
            Else
                msgTxt = "Processing deletes..."
                newVis = Visibility.Hidden
            End If
            ' The record count adds to the shared job total. A single sync makes its own job on
            ' the next lines; otherwise the shared syncJob supplies the jobId.
            syncJobTotRecords += rtnSyncCnt
            ' The badge shows the memo count only when memo records exist; a deletes-only batch
            ' hides it.
            mainWin.setQBPendingBadge(mainWin.badgeCrdMods, newVis, cCrdCnt)
            If singleSync Then syncJob = getNewSync("crd")
            newSyncStarted = False
            mainWin.setMDIconAttr(mainWin.crdProcIcon, PackIconKind.ArrowUpBoldCircleOutline, Brushes.Green, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.crdProcStatusText, Visibility.Visible, msgTxt, Brushes.Gray)
            Dim post_endpoint = syncAPIEndpoint & "qbCreditMemos?jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & dataSize & "&lastSync=" & syncDateTime & "&recordCount=" & cCrdCnt & "&delCount=" & cDelCnt
            Dim result As Galdetec.Data.App.PostResult
            ' A failed upload shows the HTTP status text in red and logs the returned errors.
            result = uploadData(post_endpoint, dataString, "Credit Memos")
            If result.success = False Then
                mainWin.setMDIconAttr(mainWin.crdProcIcon, PackIconKind.ArrowUpBoldCircleOutline, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.crdProcStatusText, Visibility.Visible, result.httpStatusResult, Brushes.Red)
                WriteLog(result.errors, False)
            Else
                If singleSync Then
                    ' Only a single sync starts processing its job straight after the upload.
                    startJobProcessing(syncJob.jobId)
                End If
                mainWin.setCardBackground(mainWin.cardCrd, True)
                mainWin.setQBPendingBadge(mainWin.badgeCrdMods, Visibility.Visible, cCrdCnt)
                mainWin.setMDIconAttr(mainWin.crdProcIcon, PackIconKind.CloudCheck, Brushes.DarkGreen, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.crdProcStatusText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)
            End If
        Else
            newSyncStarted = False
            ' The sync time is recorded only in this no-change branch; after an upload, this
            ' method records no sync time.
            setSyncTime(last_sync_name, syncDateTime, Visibility.Hidden)
            If singleSync Then
                mainWin.setVisBtn(mainWin.btnCancelSyncJob, Visibility.Hidden)
                mainWin.enableSyncControls()
                ' Auto sync is restarted only when it is enabled and its timer is not already
                ' running.
                If blnAutoSyncEnabled And Not mainWin.autoSyncTimer.IsEnabled Then mainWin.resetAutoSync()
                mainWin.setTextBlockAttr(mainWin.txtNextSync, Visibility.Hidden, "Sync In Progress", Brushes.Red)
            Else
                mainWin.setQBPendingBadge(mainWin.badgeCrdMods, Visibility.Hidden, cCrdCnt)
                mainWin.setMDIconAttr(mainWin.crdProcIcon, PackIconKind.ArrowUpBoldCircleOutline, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.crdProcStatusText, Visibility.Visible, "", Brushes.Red)
                mainWin.setVisPrg(mainWin.crdPrg, Visibility.Hidden)
            End If
        End If
        ' Both upload outcomes and the no-change branch end here, so the progress bar is hidden;
        ' the early exits hide it themselves.
        mainWin.setVisPrg(mainWin.crdPrg, Visibility.Hidden)
    End Sub
End Module
End Namespace
