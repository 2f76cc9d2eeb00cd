' Pulls sales tax codes that were changed or deleted since the last recorded sync out of the
' company file through QBFC. It pushes them to the sync API as one JSON upload. sync_tax_codes
' reads the shared last_sync dictionary to pick a start time and sends a two-request message set.
' It counts what came back, converts the raw response XML to JSON and posts it with uploadData
' under the current syncJob. When nothing changed it instead stores the new sync time through
' setSyncTime, and every step also updates the tax card on mainWin.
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
Module tax_sync

    ''' <summary>
    ''' Runs one tax code sync pass end to end. If the QBFC call reports an error or anything throws
    ''' before the upload, it returns early after showing the Set Last Sync button again and hiding
    ''' the progress bar.
    ''' </summary>
    Public Sub sync_tax_codes()
        ' Key into last_sync, also passed to setSyncTime, so the stored tax code time is read and
        ' written under the same name.
        Dim sync_type As String = "last_sync_tax"




        'Show progress indicator
        mainWin.setVisPrg(mainWin.taxPrg, Visibility.Visible)

        'status bar
        Dim strSB As String = "Tax Codes: Getting changes from QB..."

        mainWin.setMDIconAttr(mainWin.taxProcIcon, PackIconKind.Account, Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.taxProcStatusText, Visibility.Visible, strSB, Brushes.Gray)
        WriteLog(strSB, False)


        'date and time of last record that we synced

        Dim sync_time As DateTime
        ' Floor for the query start time. A first run with no stored entry queries from here,
        ' which returns every tax code.
        Dim min_last_syncdt As DateTime = DateTime.Parse("1980-01-01 00:00:00")
        Dim set_last_syncdt As DateTime = min_last_syncdt
        If (last_sync.ContainsKey(sync_type) = True) Then
            ' The element with key sync_type exists
            sync_time = last_sync(sync_type)
            ' Steps back 10 seconds so records modified right at the previous sync time are picked
            ' up again. For example, a stored 12:00:10 queries from 12:00:00. The clamp below
            ' keeps the result from falling under the 1980 floor.
            sync_time = DateAdd(DateInterval.Second, -10, sync_time)
            If sync_time < min_last_syncdt Then
                sync_time = min_last_syncdt
            End If


        Else
            ' The element with key sync_type does not exist
            last_sync.Add(sync_type, set_last_syncdt)
            ' Seeding the dictionary on a first run lets later passes find the key.
            sync_time = set_last_syncdt

        End If

        'Get date time right now (beginning of sync)
        Dim sync_time_now As Integer = UnixTime(Now())




        ' Responses come back in append order: index 0 is the tax code query and index 1 is the
        ' deleted-list query, and the handling below relies on that. Continuing on error lets the
        ' second request run even when the first fails, so both responses exist for the status
        ' check.
        Dim requestMsgSet As IMsgSetRequest = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue

        Dim salesTaxCodeQueryRq As ISalesTaxCodeQuery = requestMsgSet.AppendSalesTaxCodeQueryRq
        Dim listDelQ As IListDeletedQuery = requestMsgSet.AppendListDeletedQueryRq

        ' Both filters use the same sync_time, so changed and deleted records cover the same
        ' window. asAll includes inactive codes, so making a code inactive is also picked up.
        With salesTaxCodeQueryRq
            .ORListQuery.ListFilter.ActiveStatus.SetValue(ENActiveStatus.asAll)
            .ORListQuery.ListFilter.FromModifiedDate.SetValue(sync_time, False)
        End With

        With listDelQ
            ' Limits the deleted-list query to sales tax codes only.
            .ListDelTypeList.Add(ENListDelType.ldtSalesTaxCode)
            .DeletedDateRangeFilter.FromDeletedDate.SetValue(sync_time, False)
        End With

        Dim buffer As String = requestMsgSet.ToXMLString

        '-----
        Dim countOfTaxAjusted As Integer = 0
        Dim countOfChangedTaxCodes As Integer = 0
        Dim countOfDeletedTaxCodes As Integer = 0

        Dim resp_buffer As String = ""
        Dim resp_size_kb As Integer = 0

        Try
            ' One round trip sends both requests. Any exception from here until the upload lands
            ' in the Catch below.
            Dim responseMsgSet As IMsgSetResponse = SessionManager.DoRequests(requestMsgSet)
            ' And binds tighter than Or, so each response reads (code <> 0 And severity =
            ' "Error") Or code = 500. The tax code and deleted responses are both checked.
            If responseMsgSet.ResponseList.GetAt(0).StatusCode <> 0 _
            And responseMsgSet.ResponseList.GetAt(0).StatusSeverity = "Error" _
            Or responseMsgSet.ResponseList.GetAt(0).StatusCode = 500 _
            Or responseMsgSet.ResponseList.GetAt(1).StatusCode <> 0 _
            And responseMsgSet.ResponseList.GetAt(1).StatusSeverity = "Error" _
            Or responseMsgSet.ResponseList.GetAt(1).StatusCode = 500 Then
                WriteLog("Error: " + responseMsgSet.ResponseList.GetAt(0).StatusMessage, False)
                'Restore the Set Last Sync button
                mainWin.setVisBtn(mainWin.btnTaxSetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.taxPrg, Visibility.Hidden)
                ' Controls and auto sync are handed back here only when singleSync is set.
                If singleSync = True Then mainWin.enableSyncControls()
                If singleSync = True And blnAutoSyncEnabled = True Then mainWin.resetAutoSync()
                Return
            End If

            ' The full response XML, both responses included, is what gets converted and uploaded,
            ' not just the tax code list.
            resp_buffer = responseMsgSet.ToXMLString

            Dim response As IResponse = responseMsgSet.ResponseList.GetAt(0)

            Dim data_list As ISalesTaxCodeRetList = CType(response.Detail, ISalesTaxCodeRetList)
            Dim del_list As IListDeletedRetList
            Try
                ' If Detail holds no list, CType yields Nothing and Count throws. The empty Catch
                ' then leaves the count at 0, and the deleted list below is handled the same way.
                countOfChangedTaxCodes = data_list.Count
            Catch ex As Exception
            End Try

            response = responseMsgSet.ResponseList.GetAt(1)
            del_list = CType(response.Detail, IListDeletedRetList)
            Try
                countOfDeletedTaxCodes = del_list.Count
            Catch ex As Exception
            End Try

            ' For example, 3 changed and 1 deleted give 4. The total decides between uploading and
            ' just recording the sync time.
            countOfTaxAjusted = countOfChangedTaxCodes + countOfDeletedTaxCodes

            If countOfTaxAjusted > 0 Then
                'some records to sync
                Dim doc As New XmlDocument()

                doc.LoadXml(resp_buffer)
                ' resp_buffer now holds the compact JSON form of the whole document and becomes
                ' the upload body.
                resp_buffer = JsonConvert.SerializeXmlNode(doc, Newtonsoft.Json.Formatting.None)
                If countOfChangedTaxCodes > 0 Then
                    ' Size is the JSON byte count divided by 1024 and rounded with Math.Round's
                    ' default to-even rule. So 1536 bytes (1.5) gives 2, and 2560 bytes (2.5) also
                    ' gives 2. It stays 0 when only deletes came back, and that 0 is sent as
                    ' dataSize.
                    resp_size_kb = Math.Round((System.Text.Encoding.ASCII.GetByteCount(resp_buffer) / 1024), 0)
                    WriteLog("Serialized " + CStr(countOfChangedTaxCodes) + " tax code records, " + CStr(resp_size_kb) + " kilobytes.", False)
                Else
                    WriteLog("Serialized " + CStr(countOfDeletedTaxCodes) + " deleted records.", False)
                End If

            Else
                WriteLog("No records found", False)

            End If


            'Reset icon status
            mainWin.setMDIconAttr(mainWin.taxProcIcon, PackIconKind.Account, Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.taxProcStatusText, Visibility.Visible, "", Brushes.Black)

        Catch ex As Exception
            WriteLog("Error: " + ex.Message, False)
            mainWin.setVisBtn(mainWin.btnTaxSetLastSync, Visibility.Visible)
            mainWin.setVisPrg(mainWin.taxPrg, Visibility.Hidden)
            If singleSync = True Then mainWin.enableSyncControls()
            If singleSync = True And blnAutoSyncEnabled = True Then mainWin.resetAutoSync()
            Return
        End Try

        ' Reached only when the QBFC step succeeded and found at least one changed or deleted
        ' record.
        If countOfTaxAjusted > 0 Then

            Dim sb_job_string As String
            Dim prog_vis As Visibility
            ' With deletes only, the pending badge is hidden and the status reads Processing
            ' deletes.
            If countOfChangedTaxCodes > 0 Then
                sb_job_string = "Uploading data..."
                prog_vis = Visibility.Visible
            Else
                sb_job_string = "Processing deletes..."
                prog_vis = Visibility.Hidden
            End If

            ' syncJobTotRecords is shared and accumulates across entities. It counts deletes as
            ' well as changes.
            syncJobTotRecords = syncJobTotRecords + countOfTaxAjusted
            mainWin.setQBPendingBadge(mainWin.badgeTaxMods, prog_vis, countOfChangedTaxCodes)

            ' A standalone tax sync opens its own job. Otherwise the jobId of the existing syncJob
            ' is used.
            If singleSync = True Then syncJob = getNewSync("tax")

            'Reset icon status
            newSyncStarted = False
            mainWin.setMDIconAttr(mainWin.taxProcIcon, PackIconKind.CloudUpload, Brushes.Green, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.taxProcStatusText, Visibility.Visible, sb_job_string, Brushes.Gray)

            ' lastSync carries sync_time_now, the Unix time captured before the query. isSingle
            ' renders the Boolean as True or False.
            Dim syncUrl As String = syncAPIEndpoint & "qbSalesTaxCodes" & "?jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & resp_size_kb & "&lastSync=" & sync_time_now & "&recordCount=" & countOfChangedTaxCodes & "&delCount=" & countOfDeletedTaxCodes

            ' The returned object's success, httpStatusResult and errors fields drive the branch
            ' below.
            Dim jsonResp = uploadData(syncUrl, resp_buffer, "Tax Codes")

            If jsonResp.success = False Then

                'reset to original status
                mainWin.setMDIconAttr(mainWin.taxProcIcon, PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
                ' On failure, the HTTP status text replaces the status line in red. The progress
                ' bar is still hidden after the If.
                mainWin.setTextBlockAttr(mainWin.taxProcStatusText, Visibility.Visible, jsonResp.httpStatusResult, Brushes.Red)

                WriteLog(jsonResp.errors, False)

            Else

                ' Job processing is started from here only for a standalone sync.
                If singleSync = True Then startJobProcessing(syncJob.jobId)


                mainWin.setCardBackground(mainWin.cardTax, True)

                mainWin.setQBPendingBadge(mainWin.badgeTaxMods, Visibility.Visible, countOfChangedTaxCodes)

                'Reset icon status
                mainWin.setMDIconAttr(mainWin.taxProcIcon, PackIconKind.ClockCheck, Brushes.DarkGreen, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.taxProcStatusText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)


            End If

        Else

            'FIX FOR ACCUM ERROR IN SINGLE-ENTITY SYNC
            newSyncStarted = False
            ' With nothing to upload, the time captured at the start is stored right away, so the
            ' next pass begins from it minus 10 seconds.
            setSyncTime(sync_type, sync_time_now, Visibility.Hidden)


            ' A standalone run hands the controls back and restarts auto sync only if its timer is
            ' stopped. Inside a multi-entity run, only the tax card is cleared.
            If singleSync = True Then
                'show restart
                mainWin.setVisBtn(mainWin.btnCancelSyncJob, Visibility.Hidden)
                mainWin.enableSyncControls()

                'reset auto sync
                If blnAutoSyncEnabled = True And mainWin.autoSyncTimer.IsEnabled = False Then mainWin.resetAutoSync()
                mainWin.setTextBlockAttr(mainWin.txtNextSync, Visibility.Hidden, "Sync In Progress", Brushes.Red)
            Else

                mainWin.setQBPendingBadge(mainWin.badgeTaxMods, Visibility.Hidden, countOfChangedTaxCodes)
                mainWin.setMDIconAttr(mainWin.taxProcIcon, PackIconKind.ClockCheck, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.taxProcStatusText, Visibility.Visible, "", Brushes.Red)

                mainWin.setVisPrg(mainWin.taxPrg, Visibility.Hidden)

            End If
        End If
            'all done for this time
            mainWin.setVisPrg(mainWin.taxPrg, Visibility.Hidden)


    End Sub


End Module
End Namespace
