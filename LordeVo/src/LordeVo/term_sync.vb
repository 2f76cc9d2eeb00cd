' Syncs standard payment terms from the company file to the sync API through QBFC. sync_terms
' derives a start time from the shared last_sync dictionary. It queries terms modified since then
' together with deleted terms in one message set, then counts both results. If anything came back,
' the whole response XML goes up as JSON through uploadData under syncJob. Otherwise only
' setSyncTime records the pass, and the terms card on mainWin reflects each stage.
Imports QBFC14Lib
Imports System.Xml
Imports System.Linq
Imports Newtonsoft.Json
Imports System.Windows.Threading
Imports System.Windows.Media
Imports MaterialDesignThemes.Wpf
Imports Xceed.Wpf.Toolkit
Imports System.Windows
Imports System.Windows.Controls

Namespace LordeVo
Module term_sync

    ''' <summary>
    ''' One terms sync pass. It returns early after a QBFC error status or any exception before the
    ''' upload, hiding the progress bar and showing the Set Last Sync button again.
    ''' </summary>
    Public Sub sync_terms()
        ' The same key is used to read last_sync and to write through setSyncTime.
        Dim sync_type As String = "last_sync_trm"

        'Show progress indicator
        mainWin.setVisPrg(mainWin.trmPrg, Visibility.Visible)

        'status bar
        Dim strSB As String = "Terms: Getting changes from QB..."

        mainWin.setMDIconAttr(mainWin.trmProcIcon, PackIconKind.Account, Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.trmProcStatusText, Visibility.Visible, strSB, Brushes.Gray)
        WriteLog(strSB, False)

        'date and time of last record that we synced

        Dim sync_time As DateTime
        ' Lower bound for the start time. With no stored value the query begins here and so
        ' returns all terms.
        Dim min_last_syncdt As DateTime = DateTime.Parse("1980-01-01 00:00:00")
        Dim set_last_syncdt As DateTime = min_last_syncdt
        If (last_sync.ContainsKey(sync_type) = True) Then
            ' The element with key sync_type exists
            sync_time = last_sync(sync_type)
            ' Overlaps 10 seconds with the previous pass, for example stored 08:30:05 becomes
            ' 08:29:55, so edits stamped at the boundary are not missed. Anything earlier than the
            ' 1980 floor is raised to it.
            sync_time = DateAdd(DateInterval.Second, -10, sync_time)
            If sync_time < min_last_syncdt Then
                sync_time = min_last_syncdt
            End If


        Else
            ' The element with key sync_type does not exist
            last_sync.Add(sync_type, set_last_syncdt)
            sync_time = set_last_syncdt

        End If

        'Get date time right now (beginning of sync)
        Dim sync_time_now As Integer = UnixTime(Now())


        '-----
        Dim countOfTerms As Integer = 0
        Dim countOfChangedTerms As Integer = 0
        Dim countOfDeletedTerms As Integer = 0
        '-----

        Dim requestMsgSet As IMsgSetRequest = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        ' roeContinue keeps the deleted query running if the terms query fails. That way both
        ' status codes can be checked below.
        requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue


        ' Append order fixes the response indexes: 0 for standard terms, 1 for deleted terms.
        Dim stdTermsQueryRq As IStandardTermsQuery = requestMsgSet.AppendStandardTermsQueryRq
        Dim listDelQ As IListDeletedQuery = requestMsgSet.AppendListDeletedQueryRq

        ' asAll returns active and inactive terms, and both filters share sync_time so the two
        ' lists cover one window.
        With stdTermsQueryRq
            .ORListQuery.ListFilter.ActiveStatus.SetValue(ENActiveStatus.asAll)
            .ORListQuery.ListFilter.FromModifiedDate.SetValue(sync_time, False)
        End With

        With listDelQ
            ' Restricts the deleted query to standard terms.
            .ListDelTypeList.Add(ENListDelType.ldtStandardTerms)
            .DeletedDateRangeFilter.FromDeletedDate.SetValue(sync_time, False)
        End With

        Dim buffer As String = requestMsgSet.ToXMLString

        Dim resp_buffer As String = ""
        Dim resp_size_kb As Integer = 0
        Try
            ' Both requests go out together here.
            Dim responseMsgSet As IMsgSetResponse = SessionManager.DoRequests(requestMsgSet)

            ' Each response is evaluated as (code <> 0 And severity = "Error") Or code = 500,
            ' since And binds before Or. The terms and deleted responses are both checked.
            If responseMsgSet.ResponseList.GetAt(0).StatusCode <> 0 _
            And responseMsgSet.ResponseList.GetAt(0).StatusSeverity = "Error" _
            Or responseMsgSet.ResponseList.GetAt(0).StatusCode = 500 _
            Or responseMsgSet.ResponseList.GetAt(1).StatusCode <> 0 _
            And responseMsgSet.ResponseList.GetAt(1).StatusSeverity = "Error" _
            Or responseMsgSet.ResponseList.GetAt(1).StatusCode = 500 Then
                WriteLog("Error: " + responseMsgSet.ResponseList.GetAt(0).StatusMessage, False)
                'Restore the Set Last Sync button
                mainWin.setVisBtn(mainWin.btnTrmSetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.trmPrg, Visibility.Hidden)
                ' Controls and auto sync are restored only for a standalone terms sync.
                If singleSync = True Then mainWin.enableSyncControls()
                If singleSync = True And blnAutoSyncEnabled = True Then mainWin.resetAutoSync()
                Return
            End If

            ' The converted upload covers both responses in full.
            resp_buffer = responseMsgSet.ToXMLString

            Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)

            Dim data_list As IStandardTermsRetList = CType(response.Detail, IStandardTermsRetList)
            Dim del_list As IListDeletedRetList
            Try
                ' If Detail is empty, data_list is Nothing and Count throws. The swallowed
                ' exception keeps the count at 0, and the same applies to del_list below.
                countOfChangedTerms = data_list.Count
            Catch ex As Exception
            End Try

            response = responseMsgSet.ResponseList.GetAt(1)
            del_list = CType(response.Detail, IListDeletedRetList)
            Try
                countOfDeletedTerms = del_list.Count
            Catch ex As Exception
            End Try

            ' For example, 2 changed terms plus 2 deleted gives 4, so the upload branch runs.
            countOfTerms = countOfChangedTerms + countOfDeletedTerms

            If countOfTerms > 0 Then
                'some records to sync
                Dim doc As New XmlDocument()

                doc.LoadXml(resp_buffer)
                ' Compact JSON of the full response replaces the XML in resp_buffer.
                resp_buffer = JsonConvert.SerializeXmlNode(doc, Newtonsoft.Json.Formatting.None)
                If countOfChangedTerms > 0 Then
                    ' Kilobytes are ASCII bytes divided by 1024 and rounded half to even, so 3584
                    ' bytes (3.5) gives 4. A deletes-only result leaves 0, which goes out as
                    ' dataSize.
                    resp_size_kb = Math.Round((System.Text.Encoding.ASCII.GetByteCount(resp_buffer) / 1024), 0)
                    WriteLog("Serialized " + CStr(countOfChangedTerms) + " payment terms records, " + CStr(resp_size_kb) + " kilobytes.", False)
                Else
                    WriteLog("Serialized " + CStr(countOfDeletedTerms) + " deleted records.", False)
                End If

            Else
                WriteLog("No records found", False)

            End If


            'Reset icon status
            mainWin.setMDIconAttr(mainWin.trmProcIcon, PackIconKind.Account, Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.trmProcStatusText, Visibility.Visible, "", Brushes.Black)

        Catch ex As Exception
            WriteLog("Error: " + ex.Message, False)
            'reset to original status
            mainWin.setVisBtn(mainWin.btnTrmSetLastSync, Visibility.Visible)
            mainWin.setVisPrg(mainWin.trmPrg, Visibility.Hidden)
            If singleSync = True Then mainWin.enableSyncControls()
            If singleSync = True And blnAutoSyncEnabled = True Then mainWin.resetAutoSync()
            Return
        End Try

        ' Upload path, taken only after a successful query that found changes or deletions.
        If countOfTerms > 0 Then

            Dim sb_job_string As String
            Dim prog_vis As Visibility
            ' The pending badge is shown only when changed terms exist, not for deletes alone.
            If countOfChangedTerms > 0 Then
                sb_job_string = "Uploading data..."
                prog_vis = Visibility.Visible
            Else
                sb_job_string = "Processing deletes..."
                prog_vis = Visibility.Hidden
            End If

            ' syncJobTotRecords adds this entity's changed and deleted count to the running job
            ' total.
            syncJobTotRecords = syncJobTotRecords + countOfTerms
            mainWin.setQBPendingBadge(mainWin.badgeTrmMods, prog_vis, countOfChangedTerms)

            ' Standalone runs create a new job. Otherwise the current syncJob's jobId goes in the
            ' URL.
            If singleSync = True Then syncJob = getNewSync("trm")

            'Reset icon status
            newSyncStarted = False
            mainWin.setMDIconAttr(mainWin.trmProcIcon, PackIconKind.CloudUpload, Brushes.Green, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.trmProcStatusText, Visibility.Visible, sb_job_string, Brushes.Gray)

            ' lastSync is the Unix time taken before the query, and counts are sent separately for
            ' changed and deleted terms.
            Dim syncUrl As String = syncAPIEndpoint & "qbTerms" & "?jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & resp_size_kb & "&lastSync=" & sync_time_now & "&recordCount=" & countOfChangedTerms & "&delCount=" & countOfDeletedTerms

            ' uploadData's result decides the branch below through success, httpStatusResult and
            ' errors.
            Dim jsonResp = uploadData(syncUrl, resp_buffer, "Payment Terms")

            If jsonResp.success = False Then

                'reset to original status
                mainWin.setMDIconAttr(mainWin.trmProcIcon, PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
                ' The failure status is shown in red, and the progress bar is hidden after the If.
                mainWin.setTextBlockAttr(mainWin.trmProcStatusText, Visibility.Visible, jsonResp.httpStatusResult, Brushes.Red)

                WriteLog(jsonResp.errors, False)

            Else

                ' Job processing is started here only when this entity syncs alone.
                If singleSync = True Then startJobProcessing(syncJob.jobId)


                mainWin.setCardBackground(mainWin.cardTrm, True)

                mainWin.setQBPendingBadge(mainWin.badgeTrmMods, Visibility.Visible, countOfChangedTerms)

                'Reset icon status
                mainWin.setMDIconAttr(mainWin.trmProcIcon, PackIconKind.ClockCheck, Brushes.DarkGreen, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.trmProcStatusText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)


            End If

        Else
            'all done for this time

            'FIX FOR ACCUM ERROR IN SINGLE-ENTITY SYNC
            newSyncStarted = False
            ' No changes, so the start time is saved now and becomes the base for the next pass.
            setSyncTime(sync_type, sync_time_now, Visibility.Hidden)


            ' Standalone runs re-enable controls and restart auto sync if its timer is off.
            ' Otherwise the terms card is cleared.
            If singleSync = True Then
                'show restart
                mainWin.setVisBtn(mainWin.btnCancelSyncJob, Visibility.Hidden)
                mainWin.enableSyncControls()

                'reset auto sync
                If blnAutoSyncEnabled = True And mainWin.autoSyncTimer.IsEnabled = False Then mainWin.resetAutoSync()
                mainWin.setTextBlockAttr(mainWin.txtNextSync, Visibility.Hidden, "Sync In Progress", Brushes.Red)
            Else

                mainWin.setQBPendingBadge(mainWin.badgeTrmMods, Visibility.Hidden, countOfChangedTerms)
                mainWin.setMDIconAttr(mainWin.trmProcIcon, PackIconKind.ClockCheck, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.trmProcStatusText, Visibility.Visible, "", Brushes.Red)

                mainWin.setVisPrg(mainWin.trmPrg, Visibility.Hidden)

            End If
        End If
        ' Reached on every path that did not return early, so the progress bar always ends hidden.
        mainWin.setVisPrg(mainWin.trmPrg, Visibility.Hidden)

    End Sub


End Module
End Namespace
