Imports System.Windows
Imports System.Windows.Media

Namespace LordeVo
''' <summary>
''' Syncs payment methods from QuickBooks to the web service and drives the payment method card in
''' the main window.
''' </summary>
Module payment_method_sync

    ''' <summary>
    ''' The local sync time is written only when nothing changed. When records are uploaded, the
    ''' sync time travels to the server as the lastSync parameter instead.
    ''' </summary>
    Public Sub sync_payment_methods()
        Dim lastsync_key As String = "last_sync_pmd"
        Dim numTotal As Integer = 0
        Dim strXMLString As String
        Dim strXMLResponse As String
        Dim lastSyncTime As DateTime
        Dim endLastSyncTime As DateTime
        Dim lastSyncTimeMinus10 As DateTime
        Dim syncEndTime As Integer

        'Initialize our progress bars
        mainWin.setVisPrg(mainWin.pmdPrg, Visibility.Visible)

        'Determine date range for QB pull. If first time then use oldest date.
        Dim strProgText As String = "Payment Methods: Getting changes from QB..."
        mainWin.setMDIconAttr(mainWin.pmdProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudDownloadOutline, Brushes.Green, System.Windows.Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.pmdProcStatusText, Visibility.Visible, strProgText, Brushes.Gray)
        WriteLog(strProgText)

        ' This floor is the oldest date QB is asked for. It is used on a first run, or when the
        ' stored time minus 10 seconds falls before it.
        endLastSyncTime = DateTime.Parse("1980-01-01 00:00:00")
        lastSyncTime = endLastSyncTime

        'Look up date/time of last successful sync
        If last_sync.ContainsKey(lastsync_key) Then
            'Get last sync date and subtract ten seconds from it so that we're sure to get everything during the export
            lastSyncTimeMinus10 = last_sync(lastsync_key)
            lastSyncTimeMinus10 = DateAdd(DateInterval.Second, -10, lastSyncTimeMinus10)

            'Replace last successful sync datetime if it turns out that the date going back 10 seconds is before the oldest date in QB
            If lastSyncTimeMinus10 < endLastSyncTime Then
                lastSyncTimeMinus10 = endLastSyncTime
            End If
        Else
            'Add last sync datetime if it doesn't exist
            lastSyncTimeMinus10 = lastSyncTime
            ' A first run stores the floor date so the key exists later. The real sync time is
            ' only written by setSyncTime.
            last_sync.Add(lastsync_key, lastSyncTime)
        End If

        'Store current datetime as the time this sync is starting
        syncEndTime = UnixTime(Now)

        'Create sync request
        Dim requestSetPmd As QBFC14Lib.IMsgSetRequest = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        ' With roeContinue, QB still runs the deleted query if the modified query fails, so both
        ' responses come back.
        requestSetPmd.Attributes.OnError = QBFC14Lib.ENRqOnError.roeContinue

        ' The append order fixes the response order: GetAt(0) is this query and GetAt(1) is the
        ' deleted query below.
        Dim paymentMethodRq As QBFC14Lib.IPaymentMethodQuery = requestSetPmd.AppendPaymentMethodQueryRq()
        Dim delPmdRq As QBFC14Lib.IListDeletedQuery = requestSetPmd.AppendListDeletedQueryRq()

        'Get new/modified payment methods
        With paymentMethodRq
            .ORPaymentMethodListQuery.PaymentMethodListFilter.ActiveStatus.SetValue(QBFC14Lib.ENActiveStatus.asAll)
            .ORPaymentMethodListQuery.PaymentMethodListFilter.FromModifiedDate.SetValue(lastSyncTimeMinus10)
        End With

        'Get deleted payment methods
        With delPmdRq
            .ListDelTypeList.Add(QBFC14Lib.ENListDelType.ldtPaymentMethod)
            .DeletedDateRangeFilter.FromDeletedDate.SetValue(lastSyncTimeMinus10)
        End With

        paymentMethodRq = Nothing
        delPmdRq = Nothing

        'Store raw qbXML request
        strXMLString = requestSetPmd.ToXMLString()

        'Send sync reuests to QB and handle exceptions
        Dim responseSetPmd As QBFC14Lib.IMsgSetResponse
        Dim responsePmd As QBFC14Lib.IResponse
        Dim strJsonString As String = ""
        Dim numPmd As Integer = 0
        Dim numDelPmd As Integer = 0
        Dim intDataSize As Integer = 0


        Try
            responseSetPmd = SessionManager.DoRequests(requestSetPmd)

            'Check for any QB errors in the modified and the deleted responses
            If responseSetPmd.ResponseList.GetAt(0).StatusCode <> 0 And responseSetPmd.ResponseList.GetAt(0).StatusSeverity = "Error" Or responseSetPmd.ResponseList.GetAt(0).StatusCode = 500 Or
            responseSetPmd.ResponseList.GetAt(1).StatusCode <> 0 And responseSetPmd.ResponseList.GetAt(1).StatusSeverity = "Error" Or responseSetPmd.ResponseList.GetAt(1).StatusCode = 500 Then
                WriteLog("Error: " & responseSetPmd.ResponseList.GetAt(0).StatusMessage)
                mainWin.setVisBtn(mainWin.btnPmdSetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.pmdPrg, Visibility.Hidden)
                If singleSync Then mainWin.enableSyncControls()
                If singleSync And blnAutoSyncEnabled Then mainWin.resetAutoSync()
                Exit Sub
            End If

            'Store raw qbXML response
            strXMLResponse = responseSetPmd.ToXMLString()

            'Get number of records retrieved
            responsePmd = responseSetPmd.ResponseList.GetAt(0)
            Dim paymentMethodRs As QBFC14Lib.IPaymentMethodRetList = responsePmd.Detail
            Dim deletedPmdRs As QBFC14Lib.IListDeletedRetList
            Try
                ' When QB returns no records, Detail can be Nothing and Count throws. The count
                ' then stays 0.
                numPmd = paymentMethodRs.Count

            Catch ex As Exception

            End Try

            'Get number of deleted records retrieved
            responsePmd = responseSetPmd.ResponseList.GetAt(1)
            deletedPmdRs = responsePmd.Detail
            Try
                numDelPmd = deletedPmdRs.Count
            Catch ex As Exception

            End Try

            'Get total number of records
            numTotal = numPmd + numDelPmd

            'No need to serialize if there are no records
            If numTotal > 0 Then

                'Use JSON.net transform utility
                Dim xd As New Xml.XmlDocument()
                xd.LoadXml(strXMLResponse)
                ' The whole response is serialized, so the JSON holds both the changed list and
                ' the deleted list.
                strJsonString = Newtonsoft.Json.JsonConvert.SerializeXmlNode(xd, Newtonsoft.Json.Formatting.None)

                If numPmd > 0 Then
                    ' If we have new records we calculate the data size
                    intDataSize = Math.Round(System.Text.Encoding.ASCII.GetByteCount(strJsonString) / 1024, 0)
                    WriteLog("Serialized " & numPmd & " payment method records, " & intDataSize & " kilobytes.")
                Else
                    'We have no new records but we have deleted records
                    WriteLog("Serialized " & numDelPmd & " deleted records.")
                End If
            Else
                'Sync comes back with nothing to sync
                WriteLog("No records found")
            End If

            mainWin.setMDIconAttr(mainWin.pmdProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudDownloadOutline, Brushes.Green, System.Windows.Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.pmdProcStatusText, Visibility.Visible, "", Brushes.Black)

        Catch ex As Exception
            ' Any failure exits before setSyncTime, so the next run pulls the same date range
            ' again.
            WriteLog("Error: " & ex.Message)
            mainWin.setVisBtn(mainWin.btnPmdSetLastSync, Visibility.Visible)
            mainWin.setVisPrg(mainWin.pmdPrg, Visibility.Hidden)
            If singleSync Then mainWin.enableSyncControls()
            If singleSync And blnAutoSyncEnabled Then mainWin.resetAutoSync()
            Exit Sub
        End Try

        'If we have payment methods to save to the API...
        If numTotal > 0 Then
            'Then we start the sync job
            Dim progBarStatus As String
            Dim badgeStatus As Visibility

            If numPmd > 0 Then
                progBarStatus = "Uploading data..."
                badgeStatus = Visibility.Visible
            Else
                progBarStatus = "Processing deletes..."
                badgeStatus = Visibility.Hidden
            End If

            ' In a full sync this total builds up across the record types that share one job.
            syncJobTotRecords += numTotal

            ' The badge counts only changed records, not deletes.
            mainWin.setQBPendingBadge(mainWin.badgePmdMods, badgeStatus, numPmd)

            ' Only a single sync creates its own job. A full sync uploads into the syncJob already
            ' set.
            If singleSync Then syncJob = getNewSync("pmd")

            newSyncStarted = False

            mainWin.setMDIconAttr(mainWin.pmdProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUploadOutline, Brushes.Green, System.Windows.Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.pmdProcStatusText, Visibility.Visible, progBarStatus, Brushes.Gray)

            Dim strAPIAction As String = syncAPIEndpoint & "qbPaymentMethods?jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & intDataSize & "&lastSync=" & syncEndTime & "&recordCount=" & numPmd & "&delCount=" & numDelPmd
            Dim uploadResult As Galdetec.Data.App.PostResult = uploadData(strAPIAction, strJsonString, "Payment Methods")

            'Check if upload is successful
            If uploadResult.success = False Then
                mainWin.setMDIconAttr(mainWin.pmdProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUploadOutline, Brushes.Blue, System.Windows.Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.pmdProcStatusText, Visibility.Visible, uploadResult.httpStatusResult, Brushes.Red)
                WriteLog(uploadResult.errors)
            Else
                'If the upload is successful, we begin processing the job on the server.
                'We don't wait for the job to finish processing, since it can cause a timeout on the desktop app.
                'The server will notify the desktop app when the job is completed
                If singleSync Then startJobProcessing(syncJob.jobId)
                mainWin.setCardBackground(mainWin.cardPmd, True)
                mainWin.setQBPendingBadge(mainWin.badgePmdMods, Visibility.Visible, numPmd)
                mainWin.setMDIconAttr(mainWin.pmdProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudSyncOutline, Brushes.DarkGreen, System.Windows.Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.pmdProcStatusText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)
            End If
        Else
            ' With nothing to upload, no server job runs, so the sync time is stored right away.
            newSyncStarted = False

            ' Update last sync time
            setSyncTime(lastsync_key, syncEndTime, Visibility.Hidden)

            'We are done with this record type
            If singleSync Then

                'We are running a isolated record type sync

                'Hide sync cancel button
                mainWin.setVisBtn(mainWin.btnCancelSyncJob, Visibility.Hidden)

                'Reset our sync buttons (and progress bars if we are finished)
                mainWin.enableSyncControls()

                'Reset auto sync timer if auto sync is enabled and the timer is stopped
                If blnAutoSyncEnabled And mainWin.autoSyncTimer.IsEnabled = False Then mainWin.resetAutoSync()

                'Hide the "Sync In Progress" text
                mainWin.setTextBlockAttr(mainWin.txtNextSync, Visibility.Hidden, "Sync In Progress", Brushes.Red)

            Else

                'We are running this sync type as part of a full sync

                'Process has completed successfully. Reset indicators
                mainWin.setQBPendingBadge(mainWin.badgePmdMods, Visibility.Hidden, numPmd)
                mainWin.setMDIconAttr(mainWin.pmdProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUploadOutline, Brushes.Blue, System.Windows.Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.pmdProcStatusText, Visibility.Visible, "", Brushes.Red)
                mainWin.setVisPrg(mainWin.pmdPrg, Visibility.Hidden)

            End If

        End If

        'Reset sync progress bar
        mainWin.setVisPrg(mainWin.pmdPrg, Visibility.Hidden)
    End Sub

End Module
End Namespace
