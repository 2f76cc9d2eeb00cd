' Fetches QB item records changed since the last recorded item sync, converts the full response to
' JSON and posts it to the sync API, updating the item card on mainWin at each stage. The start
' time comes from the shared last_sync dictionary, and nowDate is taken before the query. If
' records come back, the upload goes to syncJob, which is created here only for a single sync and
' is otherwise expected to be set already. If nothing changed, nowDate is stored through
' setSyncTime instead. Both early exits and the normal path hide the progress bar and, for a
' single sync, restore the sync controls.
Imports QBFC14Lib
Imports System.Xml
Imports Newtonsoft.Json
Imports System.Text
Imports System.Windows
Imports System.Windows.Media
Imports MaterialDesignThemes.Wpf

Namespace LordeVo
Module item_sync2
    Public Sub sync_items()
        ' Key into the shared last_sync dictionary; setSyncTime gets the same key when no changes
        ' are found.
        Dim strDataType As String = "last_sync_itm"

        mainWin.setVisPrg(mainWin.itmPrg, Visibility.Visible)

        Dim strStatus As String = "Items: Getting changes from QB..."
        mainWin.setMDIconAttr(mainWin.itmProcIcon, CType(75, PackIconKind), Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.itmProcStatusText, Visibility.Visible, strStatus, Brushes.Gray)

        WriteLog(strStatus, False)

        Dim lastSync As DateTime
        Dim defaultLastSync As DateTime = DateTime.Parse("1980-01-01 00:00:00")
        ' Used when the key is missing, so the new dictionary entry and the query start at the
        ' same fixed floor.
        Dim defDefaultLastSync As DateTime = defaultLastSync

        If last_sync.ContainsKey(strDataType) Then
            lastSync = last_sync.Item(strDataType)
            'Don't forget to back up the last query time by 10 seconds
            lastSync = DateAdd(DateInterval.Second, -10, lastSync)

            ' A stored time less than 10 seconds after the floor, or any earlier time, is raised
            ' back to the floor.
            If lastSync < defaultLastSync Then lastSync = defaultLastSync
        Else
            'Create the record and add it to the last_sync dictionary
            last_sync.Add(strDataType, defDefaultLastSync)
            lastSync = defDefaultLastSync
        End If

        ' Taken before the query runs, so edits made during this run fall after it. It is sent as
        ' lastSync in the upload URL and stored by setSyncTime on the no-change path.
        Dim nowDate As Integer = UnixTime(Now)

        Dim requestSet As IMsgSetRequest = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        ' With roeContinue, an error in one request does not stop the rest of the set.
        requestSet.Attributes.OnError = ENRqOnError.roeContinue

        Dim itemQuery As IItemQuery = requestSet.AppendItemQueryRq()

        With itemQuery
            ' asAll includes inactive items, so items that were made inactive are still picked up;
            ' False keeps the time of day in the modified-date filter.
            .ORListQuery.ListFilter.ActiveStatus.SetValue(ENActiveStatus.asAll)
            .ORListQuery.ListFilter.FromModifiedDate.SetValue(lastSync, False)
        End With
        itemQuery = Nothing

        'Debug XML
        Dim strRequestXML As String = requestSet.ToXMLString()

        Dim itemCount As Integer = 0
        Dim delCount As Integer = 0
        Dim intDataSize As Integer = 0

        Dim strResponseJSON As String = ""

        Dim qbSyncResponse As IMsgSetResponse
        Dim qbSyncResponseXML As String

        Dim rsRequest As IResponse
        Dim mItemSet As Integer = 0

        Try
            qbSyncResponse = SessionManager.DoRequests(requestSet)

            ' A nonzero code only aborts when its severity is Error, so warnings continue; code
            ' 500 aborts whatever its severity.
            If (qbSyncResponse.ResponseList.GetAt(0).StatusCode <> 0 And qbSyncResponse.ResponseList.GetAt(0).StatusSeverity = "Error") _
                 Or qbSyncResponse.ResponseList.GetAt(0).StatusCode = 500 Then
                WriteLog("Error: " & qbSyncResponse.ResponseList.GetAt(0).StatusMessage, False)
                mainWin.setVisPrg(mainWin.itmPrg, Visibility.Hidden)
                If singleSync Then mainWin.enableSyncControls()
                If singleSync And blnAutoSyncEnabled Then mainWin.resetAutoSync()
                Exit Sub
            End If

            qbSyncResponseXML = qbSyncResponse.ToXMLString

            '*********************** ITEMS ***********************
            rsRequest = qbSyncResponse.ResponseList.GetAt(0)
            Dim retItmList As IORItemRetList = rsRequest.Detail
            Try
                ' When no items match, Detail can be Nothing and Count throws. The exception is
                ' swallowed so that mItemSet stays 0 and the no-records path runs.
                mItemSet = retItmList.Count
            Catch ex As Exception
                'No items fetched

            End Try

            itemCount = mItemSet

            If itemCount > 0 Then
                Dim xmlResponse As New XmlDocument()
                xmlResponse.LoadXml(qbSyncResponseXML)

                ' The whole response message is serialized, not only the item list, so status
                ' attributes travel with the data.
                strResponseJSON = JsonConvert.SerializeXmlNode(xmlResponse, Newtonsoft.Json.Formatting.None)
                ' The ASCII byte count of the JSON is divided by 1024 and rounded with
                ' Math.Round's default even rounding. For example, 1536 bytes gives 1.5, which
                ' becomes 2, and 2560 bytes gives 2.5, which also becomes 2.
                intDataSize = Math.Round(Encoding.ASCII.GetByteCount(strResponseJSON) / 1024, 0)

                WriteLog("Serialized " & mItemSet & " item records, " & intDataSize & " kilobytes.", False)

            Else
                WriteLog("No records found", False)
            End If

            mainWin.setMDIconAttr(mainWin.itmProcIcon, CType(75, PackIconKind), Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.itmProcStatusText, Visibility.Visible, "", Brushes.Black)
        Catch exErr As Exception
            WriteLog("Error: " & exErr.Message, False)
            mainWin.setVisPrg(mainWin.itmPrg, Visibility.Hidden)
            If singleSync Then mainWin.enableSyncControls()
            If singleSync And blnAutoSyncEnabled Then mainWin.resetAutoSync()
            Exit Sub
        End Try

        If itemCount > 0 Then
            Dim strImportStatus As String = "Uploading data..."

            Dim uploadStateVis As Visibility = Visibility.Visible

            ' Running total shared with the other data types' syncs in the same job.
            syncJobTotRecords += itemCount
            mainWin.setQBPendingBadge(mainWin.badgeItmMods, uploadStateVis, mItemSet)

            'Only create a new One-to-One sync job object if no job has been started
            If singleSync Then
                ' A multi-type run reuses the syncJob that is already set, so every data type
                ' posts under one jobId.
                syncJob = getNewSync("itm")
            End If

            newSyncStarted = False

            'Start item upload
            mainWin.setMDIconAttr(mainWin.itmProcIcon, PackIconKind.CloudUpload, Brushes.Green, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.itmProcStatusText, Visibility.Visible, strImportStatus, Brushes.Gray)

            ' The query string carries the job, mode, rounded size, the pre-query Unix time and
            ' the counts. delCount is always 0 here because no deleted-item query is made.
            Dim strPostURL As String = syncAPIEndpoint & "qbItems?jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & intDataSize &
                "&lastSync=" & nowDate & "&recordCount=" & mItemSet & "&delCount=" & delCount
            Dim objResult As Galdetec.Data.App.PostResult = uploadData(strPostURL, strResponseJSON, "Items")

            ' On failure, the HTTP status is left in red on the card and no sync time is recorded
            ' by this method.
            If objResult.success = False Then
                mainWin.setMDIconAttr(mainWin.itmProcIcon, PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.itmProcStatusText, Visibility.Visible, objResult.httpStatusResult, Brushes.Red)

                WriteLog(objResult.errors, False)
            Else
                If singleSync Then
                    ' Only a single sync starts server-side processing itself; in a multi-type
                    ' run, processing is not started here.
                    startJobProcessing(syncJob.jobId)
                End If


                mainWin.setCardBackground(mainWin.cardItm, True)
                mainWin.setQBPendingBadge(mainWin.badgeItmMods, Visibility.Visible, mItemSet)
                mainWin.setMDIconAttr(mainWin.itmProcIcon, PackIconKind.CloudUploadOutline, Brushes.DarkGreen, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.itmProcStatusText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)
            End If

        Else
            newSyncStarted = False
            ' Nothing changed, so the pre-query time is recorded directly and no upload or job is
            ' needed.
            Call setSyncTime(strDataType, nowDate, Visibility.Hidden)


            'Restore the sync button if the manual sync was run
            If singleSync Then
                mainWin.setVisBtn(mainWin.btnCancelSyncJob, Visibility.Hidden)

                mainWin.enableSyncControls()

                'Account for long running syncs and restart the auto sync timer if it's stopped
                If blnAutoSyncEnabled And mainWin.autoSyncTimer.IsEnabled = False Then mainWin.resetAutoSync()
                ' The next-sync label is hidden here; only its visibility matters on this path.
                mainWin.setTextBlockAttr(mainWin.txtNextSync, Visibility.Hidden, "Sync In Progress", Brushes.Red)

            Else
                mainWin.setQBPendingBadge(mainWin.badgeItmMods, Visibility.Hidden, mItemSet)

                mainWin.setMDIconAttr(mainWin.itmProcIcon, PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.itmProcStatusText, Visibility.Visible, "", Brushes.Red)

                mainWin.setVisPrg(mainWin.itmPrg, Visibility.Hidden)
            End If

        End If

        ' Reached on every path that does not exit early, so the progress bar is always cleared.
        mainWin.setVisPrg(mainWin.itmPrg, Visibility.Hidden)

    End Sub
End Module
End Namespace
