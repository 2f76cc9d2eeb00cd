' Pulls class-list changes from QuickBooks since the last recorded sync and uploads them to the
' sync API. One message set carries two queries that share one start date from the shared
' last_sync dictionary: a class query by modification date and a deleted-list query for classes.
' The combined response XML is converted to JSON and posted as a whole. The main window's icon,
' status text, badge and progress bar are updated at each stage. When neither query finds
' anything, the sync time is recorded instead of uploading, and a single sync gives the sync
' controls back to the user.
Imports System.Windows
Imports System.Windows.Media
Imports MaterialDesignThemes.Wpf
Imports Newtonsoft.Json
Imports QBFC14Lib

Namespace LordeVo
Module class_sync
    Sub sync_classes()
        Dim last_sync_name As String = "last_sync_cls"
        mainWin.setVisPrg(mainWin.clsPrg, Visibility.Visible)
        'Current Classes Sync
        Dim msg As String = "Classes: Getting changes from QB..."
        mainWin.setMDIconAttr(mainWin.clsProcIcon, PackIconKind.CloudRefresh, Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.clsProcStatusText, Visibility.Visible, msg, Brushes.Gray)
        WriteLog(msg, False)
        Dim lastSyncDate As Date
        ''Base date
        Dim baseDate As Date = Date.Parse("1980-01-01 00:00:00")
        Dim rtnSyncDate As Date = baseDate

        ' The stored time is moved back 10 seconds so changes made right around the previous sync
        ' are fetched again; a stored 10:00:30 gives a start of 10:00:20. A start earlier than the
        ' base date is raised to it.
        If last_sync.ContainsKey(last_sync_name) Then
            lastSyncDate = last_sync(last_sync_name).AddSeconds(-10)
            If lastSyncDate < baseDate Then lastSyncDate = baseDate
        Else
            ' On a first run the base date is stored under the key, so the query covers every
            ' class modified or deleted since that date.
            last_sync.Add(last_sync_name, rtnSyncDate)
            lastSyncDate = rtnSyncDate
        End If
        ' Taken before the request is sent. It is passed to the API as lastSync and, when nothing
        ' changed, saved through setSyncTime.
        Dim syncDateTime = UnixTime(Now())
        Dim cMsgSetReq As QBFC14Lib.IMsgSetRequest
        cMsgSetReq = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        ''Qb SDK Tells us these attributes improve performance:
        cMsgSetReq.Attributes.OnError = QBFC14Lib.ENRqOnError.roeContinue
        ' Responses come back in append order: index 0 answers the class query and index 1 the
        ' deleted query, and the reads below depend on that.
        Dim cCQ As QBFC14Lib.IClassQuery = cMsgSetReq.AppendClassQueryRq()
        Dim ldq As QBFC14Lib.IListDeletedQuery = cMsgSetReq.AppendListDeletedQueryRq()
        With cCQ
            ' asAll includes inactive classes, so changes to inactive classes are returned as
            ' well.
            .ORListQuery.ListFilter.ActiveStatus.SetValue(ENActiveStatus.asAll)
            .ORListQuery.ListFilter.FromModifiedDate.SetValue(lastSyncDate)
        End With
        With ldq
            .ListDelTypeList.Add(ENListDelType.ldtClass)
            .DeletedDateRangeFilter.FromDeletedDate.SetValue(lastSyncDate)
        End With
        cCQ = Nothing
        ldq = Nothing
        Dim sync_cur_req As String
        sync_cur_req = cMsgSetReq.ToXMLString()
        Dim cMsgSetResp As QBFC14Lib.IMsgSetResponse
        Dim cRespList As QBFC14Lib.IResponse
        Dim cQBXML As String
        Dim rtnSyncCnt As Integer = 0
        Dim cClsCnt As Integer = 0
        Dim cDelCnt As Integer = 0
        Dim cClsList As QBFC14Lib.IClassRetList
        Dim cDelList As QBFC14Lib.IListDeletedRetList
        Dim dataString As String = ""
        Dim dataSize As Integer = 0

        Try
            cMsgSetResp = SessionManager.DoRequests(cMsgSetReq)
            ' And binds tighter than Or, so the test is (non-zero and Error) or 500. Only the
            ' class query's response is tested here. A match ends the sync without uploading or
            ' recording a time.
            If cMsgSetResp.ResponseList.GetAt(0).StatusCode <> 0 And cMsgSetResp.ResponseList.GetAt(0).StatusSeverity = "Error" Or cMsgSetResp.ResponseList.GetAt(0).StatusCode = 500 Then
                WriteLog("Error: " & cMsgSetResp.ResponseList.GetAt(0).StatusMessage, False)
                mainWin.setVisPrg(mainWin.clsPrg, Visibility.Hidden)
                Exit Sub
            End If

            cQBXML = cMsgSetResp.ToXMLString()

            cRespList = cMsgSetResp.ResponseList.GetAt(0)
            cClsList = cRespList.Detail

            ' When the query returns no list, reading Count throws; the exception is swallowed and
            ' the count stays 0.
            Try
                cClsCnt = cClsList.Count
            Catch ex As Exception
            End Try

            cRespList = cMsgSetResp.ResponseList.GetAt(1)
            cDelList = cRespList.Detail

            Try
                cDelCnt = cDelList.Count
            Catch ex As Exception
            End Try

            rtnSyncCnt = cClsCnt + cDelCnt

            ' The whole message-set response, deleted entries included, becomes one compact JSON
            ' string. It is built only when at least one record came back.
            If rtnSyncCnt > 0 Then
                Dim doc As New System.Xml.XmlDocument()
                doc.LoadXml(cQBXML)
                dataString = JsonConvert.SerializeXmlNode(doc, Newtonsoft.Json.Formatting.None)

                If cClsCnt > 0 Then
                    ' Size in whole kilobytes: a 5,000-character ASCII payload gives 4.88, stored
                    ' as 5. In a deletes-only batch this line is skipped, so dataSize stays 0 in
                    ' the upload query string.
                    dataSize = Math.Round(Text.Encoding.ASCII.GetByteCount(dataString) / 1024, 0)
                    WriteLog("Serialized " & cClsCnt & " class records, " & dataSize & " kilobytes.", False)
                Else
                    WriteLog("Serialized " & cDelCnt & " class records.", False)
                End If
            Else
                WriteLog("No records found", False)
            End If
            mainWin.setMDIconAttr(mainWin.clsProcIcon, PackIconKind.CloudRefresh, Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.clsProcStatusText, Visibility.Visible, "", Brushes.Black)
        Catch ex As Exception
            WriteLog("Error: " & ex.Message, False)
            mainWin.setVisPrg(mainWin.clsPrg, Visibility.Hidden)
            Exit Sub
        End Try

        If rtnSyncCnt > 0 Then
            Dim msgTxt As String
            Dim newVis As Visibility
            If cClsCnt > 0 Then
                msgTxt = "Uploading data..."
                newVis = Visibility.Visible
            Else
                msgTxt = "Processing deletes..."
                newVis = Visibility.Hidden
            End If
            ' The record count adds to the shared job total. A single sync creates its own job
            ' below; otherwise the shared syncJob already in place supplies the jobId.
            syncJobTotRecords += rtnSyncCnt
            ' The badge shows the class count only when class records exist; a deletes-only batch
            ' hides it.
            mainWin.setQBPendingBadge(mainWin.badgeClsMods, newVis, cClsCnt)
            If singleSync Then syncJob = getNewSync("cls")
            newSyncStarted = False
            mainWin.setMDIconAttr(mainWin.clsProcIcon, PackIconKind.ArrowUpBoldCircleOutline, Brushes.Green, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.clsProcStatusText, Visibility.Visible, msgTxt, Brushes.Gray)
            Dim post_endpoint = syncAPIEndpoint & "qbClasses?jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & dataSize & "&lastSync=" & syncDateTime & "&recordCount=" & cClsCnt & "&delCount=" & cDelCnt
            Dim result As Galdetec.Data.App.PostResult
            ' A failed upload shows the HTTP status text in red and logs the returned errors.
            result = uploadData(post_endpoint, dataString, "Classes")
            If result.success = False Then
                mainWin.setMDIconAttr(mainWin.clsProcIcon, PackIconKind.ArrowUpBoldCircleOutline, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.clsProcStatusText, Visibility.Visible, result.httpStatusResult, Brushes.Red)
                WriteLog(result.errors, False)
            Else
                If singleSync Then
                    ' Only a single sync starts processing its job straight after the upload.
                    startJobProcessing(syncJob.jobId)
                End If
                mainWin.setCardBackground(mainWin.cardCls, True)
                mainWin.setQBPendingBadge(mainWin.badgeClsMods, Visibility.Visible, cClsCnt)
                mainWin.setMDIconAttr(mainWin.clsProcIcon, PackIconKind.CloudCheck, Brushes.DarkGreen, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.clsProcStatusText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)
            End If
        Else
            newSyncStarted = False
            ' The sync time is recorded only in this no-change branch; after an upload, this
            ' method records no sync time.
            setSyncTime(last_sync_name, syncDateTime, Visibility.Hidden)
            If singleSync Then
                mainWin.setVisBtn(mainWin.btnCancelSyncJob, Visibility.Hidden)
                mainWin.enableSyncControls()
                If blnAutoSyncEnabled And Not mainWin.autoSyncTimer.IsEnabled Then mainWin.resetAutoSync()
                mainWin.setTextBlockAttr(mainWin.txtNextSync, Visibility.Hidden, "Sync In Progress", Brushes.Red)
            Else
                mainWin.setQBPendingBadge(mainWin.badgeClsMods, Visibility.Hidden, cClsCnt)
                mainWin.setMDIconAttr(mainWin.clsProcIcon, PackIconKind.ArrowUpBoldCircleOutline, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.clsProcStatusText, Visibility.Visible, "", Brushes.Red)
                mainWin.setVisPrg(mainWin.clsPrg, Visibility.Hidden)
            End If
        End If
        ' Both upload outcomes and the no-change branch end here, so the progress bar is hidden;
        ' the early exits hide it themselves.
        mainWin.setVisPrg(mainWin.clsPrg, Visibility.Hidden)
    End Sub
End Module
End Namespace
