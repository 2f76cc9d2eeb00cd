' Pulls QuickBooks Desktop bills through QBFC and posts each response, as JSON, to the sync API,
' updating the bill card in the main window as it goes. sync_bills works out a start date from
' last_sync and data_months. Unless the start date falls within a day of the data window start, it
' first sends a deleted-bill query. It then sends a metadata-only count query, followed by an
' iterator-paged bill query whose pages are each serialized and uploaded. It shares globals such
' as last_sync, syncJob, syncJobTotRecords and singleSync with the rest of the program. Every
' failure path restores the UI and returns without saving a new sync time.
Imports Galdetec.Data
Imports Galdetec.Data.App
Imports QBFC14Lib
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports Galdetec.Data.Integrations.Accounting.QBD.Sync
Imports Galdetec.Data.Models.Entities

Namespace LordeVo
''' <summary>
''' Holds the bill sync; elementName is both the suffix of the last_sync key and the key into
''' dataElements for display names.
''' </summary>
Module bill_sync
    Dim bilUpdateItems As List(Of UpdateItem) = New List(Of UpdateItem)()
    Dim elementName As String = "bil"

    ''' <summary>
    ''' blnSecondarySync stops a new sync job from being created when singleSync is set, so the
    ''' bills upload goes into the job already in syncJob; blnIsFinalElement makes this run start
    ''' job processing once bills are done.
    ''' </summary>
    Public Sub sync_bills(blnSecondarySync As Boolean, blnIsFinalElement As Boolean)
        ' With elementName "bil" this yields "last_sync_bil", the key read from and written to the
        ' last_sync dictionary and passed to setSyncTime.
        Dim lastSyncKey As String = "last_sync_" + elementName

        'Reset the progress bar
        mainWin.setVisPrg(mainWin.bilPrg, Visibility.Visible)

        Dim strStatusText As String = "Bills: Getting changes from QB..."
        mainWin.setMDIconAttr(mainWin.bilProcIcon, MaterialDesignThemes.Wpf.PackIconKind.LoadingIndicator, Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.bilProcStatusText, Visibility.Visible, strStatusText, Brushes.Gray)
        WriteLog(strStatusText, False)

        Dim dtLastSync As Date
        Dim blnIsInitSync As Boolean = False

        'If we have an entry in the last_sync dictionary for this particular data type, then load up the corresponding date
        Dim dtIniSync As Date = DateAdd(DateInterval.Month, -data_months, Now)
        ' dtIniSync is the oldest date allowed, for example Now minus 12 months when data_months
        ' is 12; mnthsAgoDt keeps that same value for the later initial-sync comparison.
        Dim mnthsAgoDt As Date = dtIniSync
        ' A stored date is moved back 10 seconds and then clamped to the window. For example, with
        ' data_months 12, a stored date 18 months ago becomes the window start itself.
        If last_sync.ContainsKey(lastSyncKey) Then
            dtLastSync = last_sync.Item(lastSyncKey)

            'Get 10 seconds before the last sync to ensure we're capturing all data
            dtLastSync = DateAdd(DateInterval.Second, -10, dtLastSync)

            'If the last sync is further back than data_month allows, set it back to the max allowed date range
            If dtLastSync < dtIniSync Then dtLastSync = dtIniSync
        Else
            ' The first run stores the window start as this element's last sync date and starts
            ' from it.
            last_sync.Add(lastSyncKey, mnthsAgoDt)
            ' From here on dtLastSync is the single lower bound used by the deleted query and both
            ' bill queries.
            dtLastSync = mnthsAgoDt
        End If

        'If the datetime of the last sync in the settings file is equal to the default mnthsAgoDt value
        'mark this as an initial sync
        If dtLastSync = mnthsAgoDt Then
            ' A clamped stored date also equals mnthsAgoDt, so an old last sync is treated as an
            ' initial sync too; initial syncs filter by transaction date instead of modified date.
            blnIsInitSync = True
        End If

        ' Captured before any QuickBooks request, so edits made while paging are not skipped by
        ' the next run; it is sent as lastSync on every upload and saved as the sync time when
        ' nothing is found.
        Dim unixSyncStartTime As Integer = UnixTime(Now())

        Dim iRecCountTotal As Integer = 0
        Dim iRecCount As Integer = 0
        Dim iRecRemainingCount As Integer = 0
        Dim strIteratorID As String = ""
        Dim iRecCountRemaining As Integer = 0
        Dim MoreData As Boolean = True
        Dim bilSerializedJson As String = ""
        Dim dataSize As Integer = 0

        ' A fresh job is created only for a standalone run; a secondary run reuses the jobId
        ' already held in syncJob.
        If singleSync And Not blnSecondarySync Then
            syncJob = getNewSync(elementName)
        End If

        ' Clears the global newSyncStarted flag before any request is sent.
        newSyncStarted = False

        'Create the message set request object
        Dim requestMsgSet As IMsgSetRequest = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)

        ' roeContinue lets QuickBooks keep processing the message set after an error, so failures
        ' are detected from each response's status rather than by the whole request being
        ' rejected.
        requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue

        Dim responseMsgSet As IMsgSetResponse
        Dim response As IResponse
        Dim responseXML As String
        Dim badgeVisibility As Visibility

        Dim bilQuery As IBillQuery
        ' DateDiff counts whole days between the two dates; on an initial sync the dates are equal
        ' and dtDiff is 0. Example: a last sync 2 days ago with a 12-month window gives about
        ' -363, so deletes are queried.
        Dim dtDiff As Long = DateDiff(DateInterval.Day, dtLastSync, dtIniSync)
        If Math.Abs(dtDiff) > 1 Then

            Dim deleteList As ITxnDeletedQuery = requestMsgSet.AppendTxnDeletedQueryRq()
            With deleteList
                .TxnDelTypeList.Add(ENTxnDelType.tdtBill)
                ' Only bills deleted on or after dtLastSync are requested; TxnDelTypeList
                ' restricts the query to bills.
                .DeletedDateRangeFilter.FromDeletedDate.SetValue(dtLastSync)
            End With
            deleteList = Nothing

            'Send the request and get the response from QuickBooks
            Try
                responseMsgSet = SessionManager.DoRequests(requestMsgSet)

                mainWin.setMDIconAttr(mainWin.bilProcIcon, MaterialDesignThemes.Wpf.PackIconKind.LoadingIndicator, Brushes.Green, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.bilProcStatusText, Visibility.Visible, "", Brushes.Black)

                ' And binds tighter than Or in VB, so this reads (non-zero code And severity
                ' "Error") Or code 500; warnings and informational codes such as "no match" pass
                ' through as success.
                If responseMsgSet.ResponseList.GetAt(0).StatusCode <> 0 And responseMsgSet.ResponseList.GetAt(0).StatusSeverity = "Error" Or
                    responseMsgSet.ResponseList.GetAt(0).StatusCode = 500 Then

                    WriteLog("Error: " & responseMsgSet.ResponseList.GetAt(0).StatusMessage, False)

                    'Re-enable controls
                    mainWin.setVisBtn(mainWin.btnBilSetLastSync, Visibility.Visible)
                    mainWin.setVisPrg(mainWin.bilPrg, Visibility.Hidden)

                    ' Sync controls and the auto-sync timer are restored only for standalone runs;
                    ' otherwise the caller running several elements owns that state.
                    If singleSync Then
                        mainWin.enableSyncControls()
                    End If

                    If singleSync And blnAutoSyncEnabled Then
                        mainWin.resetAutoSync()
                    End If

                    ' Returning here leaves the stored last sync unchanged, so the next run
                    ' retries from the same date.
                    Exit Sub
                End If

                responseXML = responseMsgSet.ToXMLString
                response = responseMsgSet.ResponseList.GetAt(0)
                ' Detail is Nothing when QuickBooks finds no match; Count then throws and the
                ' catch below turns that into a count of 0.
                Dim deleteRetList As ITxnDeletedRetList = response.Detail

                Try
                    iRecCount = deleteRetList.Count
                Catch ex As Exception
                    iRecCount = 0
                End Try
                iRecCountTotal += iRecCount
                ' syncJobTotRecords is a running total across all elements in the job, while
                ' iRecCountTotal counts bill and deleted records for this run only.
                syncJobTotRecords += iRecCount

                If iRecCount > 0 Then
                    'Get the XML and serialize into JSON
                    Dim xmlAsDict As Xml.XmlDocument = New Xml.XmlDocument
                    xmlAsDict.LoadXml(responseXML)
                    ' The whole response envelope, status attributes included, is converted, not
                    ' just the returned list. The size is then ASCII bytes / 1024 rounded with
                    ' midpoint-to-even rounding: 1,536 bytes gives 2 KB and 512 bytes gives 0.
                    bilSerializedJson = JsonConvert.SerializeXmlNode(xmlAsDict, Formatting.None)

                    'Get the data size
                    dataSize = Math.Round(System.Text.Encoding.ASCII.GetByteCount(bilSerializedJson) / 1024, 0)
                    WriteLog("Serialized " & iRecCount & " deleted records, " & dataSize & " kilobytes.", False)
                Else
                    WriteLog("No deleted records found", False)
                End If

            Catch ex As Exception
                WriteLog("Error: " & ex.Message, False)

                mainWin.setVisBtn(mainWin.btnBilSetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.bilPrg, Visibility.Hidden)

                If singleSync Then
                    mainWin.enableSyncControls()
                End If

                If singleSync And blnAutoSyncEnabled Then
                    mainWin.resetAutoSync()
                End If
                Exit Sub
            End Try

            'Upload delete record JSON to API
            If iRecCount > 0 Then
                Dim strDataStatus As String = "Uploading deletes..."
                mainWin.setMDIconAttr(mainWin.bilProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Upload, Brushes.Green, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.bilProcStatusText, Visibility.Visible, strDataStatus, Brushes.Gray)
                ' isDeletes=true tells the endpoint this payload lists deletions; the same jobId,
                ' dataSize, record count and unixSyncStartTime travel as query parameters, with
                ' the JSON as the body.
                Dim postResult As PostResult = uploadData(syncAPIEndpoint & "qbBills?jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & dataSize & "&lastSync=" & unixSyncStartTime & "&recordCount=" & iRecCount & "&isDeletes=true", bilSerializedJson, dataElements(elementName).descriptionPlural)

                ' A failed upload shows the HTTP status text in red on the card and ends the run
                ' before any bill pages are fetched.
                If Not postResult.success Then
                    mainWin.setMDIconAttr(mainWin.bilProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Upload, Brushes.Blue, Visibility.Hidden)
                    mainWin.setTextBlockAttr(mainWin.bilProcStatusText, Visibility.Visible, postResult.httpStatusResult, Brushes.Red)

                    WriteLog(postResult.errors, False)

                    'reenable this sync button
                    mainWin.setVisBtn(mainWin.btnBilSetLastSync, Visibility.Visible)

                    'Hide progress bar
                    mainWin.setVisPrg(mainWin.bilPrg, Visibility.Hidden)

                    If singleSync Then
                        mainWin.enableSyncControls()
                    End If

                    If singleSync And blnAutoSyncEnabled Then
                        mainWin.resetAutoSync()
                    End If

                    Exit Sub
                End If
            End If
        End If

        ' The count query below is informational only: its result is logged, and any failure is
        ' swallowed so the real query still runs.
        WriteLog("Getting estimated record count for this element", False)
        ' Removes the deleted-bill request so it is not sent again alongside the bill query in the
        ' same message set.
        requestMsgSet.ClearRequests()
        bilQuery = requestMsgSet.AppendBillQueryRq()

        With bilQuery
            ' Filters match the paged query below, so the logged estimate describes the same set
            ' of bills.
            If Not blnIsInitSync Then
                .ORBillQuery.BillFilter.ORDateRangeFilter.ModifiedDateRangeFilter.FromModifiedDate.SetValue(dtLastSync)
            Else
                'Pull data as far back as the configured limits for Initial Sync
                .ORBillQuery.BillFilter.ORDateRangeFilter.TxnDateRangeFilter.ORTxnDateRangeFilter.TxnDateFilter.FromTxnDate.SetValue(dtLastSync)
            End If

            ' mdMetaDataOnly makes QuickBooks return only retCount, with no bill records.
            .metaData.SetValue(ENmetaData.mdMetaDataOnly)
        End With

        Try
            responseMsgSet = SessionManager.DoRequests(requestMsgSet)
            response = responseMsgSet.ResponseList.GetAt(0)

            With response
                If .StatusCode <> 0 And .StatusSeverity = "Error" Or .StatusCode = 500 Then
                    WriteLog("Error: " & .StatusMessage, False)
                Else
                    WriteLog("Estimated total records to return: " & .retCount, False)
                End If
            End With

        Catch ex As Exception
        End Try

        'Reset the request message set, and send the multi-paged request
        requestMsgSet.ClearRequests()

        ' A new query object is needed because ClearRequests dropped the metadata request; this
        ' one is kept and re-sent for every page.
        bilQuery = requestMsgSet.AppendBillQueryRq()

        With bilQuery
            If Not blnIsInitSync Then
                .ORBillQuery.BillFilter.ORDateRangeFilter.ModifiedDateRangeFilter.FromModifiedDate.SetValue(dtLastSync)
            Else
                'Pull data as far back as the configured limits for Initial Sync
                .ORBillQuery.BillFilter.ORDateRangeFilter.TxnDateRangeFilter.ORTxnDateRangeFilter.TxnDateFilter.FromTxnDate.SetValue(dtLastSync)
            End If

            ' Line items and linked transactions are included in each bill. MaxReturned sets the
            ' page size to maxQBRecCount. OwnerID "0" asks for public custom-field data, and
            ' itStart opens a new iterator.
            .IncludeLineItems.SetValue(True)
            .IncludeLinkedTxns.SetValue(True)
            .ORBillQuery.BillFilter.MaxReturned.SetValue(maxQBRecCount)
            .OwnerIDList.Add("0")
            .iterator.SetValue(ENiterator.itStart)
        End With

        Try
            ' This first request returns the first page plus the iteratorID and remaining count
            ' needed by the paging loop.
            responseMsgSet = SessionManager.DoRequests(requestMsgSet)
            response = responseMsgSet.ResponseList.GetAt(0)

            'Check the current response, make sure no errors are returned
            With response
                If .StatusCode <> 0 And .StatusSeverity = "Error" Or .StatusCode = 500 Then
                    WriteLog("Error: " & .StatusMessage, False)
                    MoreData = False

                    'Re-enable this sync button
                    mainWin.setVisBtn(mainWin.btnBilSetLastSync, Visibility.Visible)

                    'Hide progress bar
                    mainWin.setVisPrg(mainWin.bilPrg, Visibility.Hidden)

                    If singleSync Then
                        mainWin.enableSyncControls()
                    End If

                    If singleSync And blnAutoSyncEnabled Then
                        mainWin.resetAutoSync()
                    End If

                    Exit Sub
                End If

                ' The iteratorID must be sent back with itContinue to fetch the next page; a
                ' remaining count of 0 means this page is the last.
                strIteratorID = .iteratorID
                iRecCountRemaining = .iteratorRemainingCount
                If iRecCountRemaining = 0 Then MoreData = False
            End With

            responseXML = responseMsgSet.ToXMLString
            Dim retList As IBillRetList = response.Detail

            'Try to get the return count
            Try
                ' Same fallback as for deletes: if Detail is Nothing, the count becomes 0 and
                ' nothing is uploaded for this page.
                iRecCount = retList.Count
            Catch ex As Exception
                iRecCount = 0
            End Try
            iRecCountTotal += iRecCount
            syncJobTotRecords += iRecCount

            If MoreData Then
                ' The bar is per page, not cumulative. A page of 100 with 250 remaining shows 100
                ' of 350; when no pages remain the bar is hidden.
                mainWin.setProgressBarAttr(mainWin.pbarBil, iRecCount, iRecCount + iRecCountRemaining, Visibility.Visible, Brushes.Green)
            Else
                mainWin.setProgressBarAttr(mainWin.pbarBil, 0, 0, Visibility.Hidden, Brushes.Green)
            End If

            If iRecCount > 0 Then
                'Get the XML and serialize into JSON
                Dim xmlAsDict As Xml.XmlDocument = New Xml.XmlDocument
                xmlAsDict.LoadXml(responseXML)
                ' Each page is serialized independently; bilSerializedJson and dataSize are
                ' overwritten on every page.
                bilSerializedJson = JsonConvert.SerializeXmlNode(xmlAsDict, Formatting.None)

                'Get the data size
                dataSize = Math.Round(System.Text.Encoding.ASCII.GetByteCount(bilSerializedJson) / 1024, 0)
                WriteLog("Serialized " & iRecCount & " " & dataElements(elementName).description & " records, " & dataSize & " kilobytes.", False)
            Else
                WriteLog("No records found", False)
            End If

            mainWin.setMDIconAttr(mainWin.bilProcIcon, MaterialDesignThemes.Wpf.PackIconKind.LoadingIndicator, Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.bilProcStatusText, Visibility.Visible, "", Brushes.Black)
        Catch ex As Exception
            WriteLog("Error: " & ex.Message, False)

            mainWin.setVisBtn(mainWin.btnBilSetLastSync, Visibility.Visible)
            mainWin.setVisPrg(mainWin.bilPrg, Visibility.Hidden)

            If singleSync Then
                mainWin.enableSyncControls()
            End If

            If singleSync And blnAutoSyncEnabled Then
                mainWin.resetAutoSync()
            End If
            MoreData = False
            Exit Sub
        End Try

        'Upload first page data to API
        If iRecCount > 0 Then
            Dim strDataStatus As String = "Uploading data..."
            mainWin.setMDIconAttr(mainWin.bilProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Upload, Brushes.Green, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.bilProcStatusText, Visibility.Visible, strDataStatus, Brushes.Gray)
            ' Unlike the deletes upload, isDeletes is false here; the description argument is the
            ' plural element name.
            Dim postResult As PostResult = uploadData(syncAPIEndpoint & "qbBills?jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & dataSize & "&lastSync=" & unixSyncStartTime & "&recordCount=" & iRecCount & "&isDeletes=false", bilSerializedJson, dataElements(elementName).descriptionPlural)

            If Not postResult.success Then
                mainWin.setMDIconAttr(mainWin.bilProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Upload, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.bilProcStatusText, Visibility.Visible, postResult.httpStatusResult, Brushes.Red)

                WriteLog(postResult.errors, False)

                'reenable this sync button
                mainWin.setVisBtn(mainWin.btnBilSetLastSync, Visibility.Visible)

                'Hide progress bar
                mainWin.setVisPrg(mainWin.bilPrg, Visibility.Hidden)

                If singleSync Then
                    mainWin.enableSyncControls()
                End If

                If singleSync And blnAutoSyncEnabled Then
                    mainWin.resetAutoSync()
                End If

                Exit Sub
            End If
        End If

        'Loop to retrieve remaining pages of data
        Do While MoreData
            ' Only the iterator fields change; the date filter, page size and other options set on
            ' bilQuery are re-sent unchanged with each continue request.
            With bilQuery
                .iteratorID.SetValue(strIteratorID)
                .iterator.SetValue(ENiterator.itContinue)
            End With

            Try
                ' Each pass fetches one page; the loop ends once a response reports no remaining
                ' records, or exits the sub on any error.
                responseMsgSet = SessionManager.DoRequests(requestMsgSet)
                response = responseMsgSet.ResponseList.GetAt(0)

                'Check the current response, make sure no errors are returned
                With response
                    If .StatusCode <> 0 And .StatusSeverity = "Error" Or .StatusCode = 500 Then
                        WriteLog("Error: " & .StatusMessage, False)
                        MoreData = False

                        'reenable this sync button
                        mainWin.setVisBtn(mainWin.btnBilSetLastSync, Visibility.Visible)

                        'Hide progress bar
                        mainWin.setVisPrg(mainWin.bilPrg, Visibility.Hidden)

                        If singleSync Then
                            mainWin.enableSyncControls()
                        End If

                        If singleSync And blnAutoSyncEnabled Then
                            mainWin.resetAutoSync()
                        End If

                        Exit Sub
                    End If

                    strIteratorID = .iteratorID
                    iRecCountRemaining = .iteratorRemainingCount
                    If iRecCountRemaining = 0 Then MoreData = False
                End With

                responseXML = responseMsgSet.ToXMLString
                Dim retList As IBillRetList = response.Detail

                'Try to get the return count
                iRecCount = 0
                ' iRecCount is reset just above so that, if Count throws, the previous page's
                ' count is not uploaded or added to the totals again.
                Try
                    iRecCount = retList.Count
                Catch ex As Exception
                End Try
                iRecCountTotal += iRecCount
                syncJobTotRecords += iRecCount

                If MoreData Then
                    ' Progress again reflects only this page against what remains after it.
                    mainWin.setProgressBarAttr(mainWin.pbarBil, iRecCount, iRecCount + iRecCountRemaining, Visibility.Visible, Brushes.Green)
                Else
                    mainWin.setProgressBarAttr(mainWin.pbarBil, 0, 0, Visibility.Hidden, Brushes.Green)
                End If

                If iRecCount > 0 Then
                    'Get the XML and serialize into JSON
                    Dim xmlAsDict As Xml.XmlDocument = New Xml.XmlDocument
                    xmlAsDict.LoadXml(responseXML)
                    bilSerializedJson = JsonConvert.SerializeXmlNode(xmlAsDict, Formatting.None)

                    'Get the data size
                    dataSize = Math.Round(System.Text.Encoding.ASCII.GetByteCount(bilSerializedJson) / 1024, 0)
                    WriteLog("Serialized " & iRecCount & " " & dataElements(elementName).description & " records, " & dataSize & " kilobytes.", False)
                Else
                    WriteLog("No records found", False)
                End If

                mainWin.setMDIconAttr(mainWin.bilProcIcon, MaterialDesignThemes.Wpf.PackIconKind.LoadingIndicator, Brushes.Green, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.bilProcStatusText, Visibility.Visible, "", Brushes.Black)
            Catch ex As Exception
                WriteLog("Error: " & ex.Message, False)

                mainWin.setVisBtn(mainWin.btnBilSetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.bilPrg, Visibility.Hidden)

                If singleSync Then
                    mainWin.enableSyncControls()
                End If

                If singleSync And blnAutoSyncEnabled Then
                    mainWin.resetAutoSync()
                End If
                MoreData = False
                Exit Sub
            End Try

            'upload data to API
            If iRecCount > 0 Then
                Dim strDataStatus As String = "Uploading data..."
                mainWin.setMDIconAttr(mainWin.bilProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Upload, Brushes.Green, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.bilProcStatusText, Visibility.Visible, strDataStatus, Brushes.Gray)
                ' The description passed here is prefixed with the page's record count, unlike the
                ' first-page upload.
                Dim postResult As PostResult = uploadData(syncAPIEndpoint & "qbBills?jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & dataSize & "&lastSync=" & unixSyncStartTime & "&recordCount=" & iRecCount & "&isDeletes=false", bilSerializedJson, iRecCount & dataElements(elementName).descriptionPlural)

                If Not postResult.success Then
                    mainWin.setMDIconAttr(mainWin.bilProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Upload, Brushes.Blue, Visibility.Hidden)
                    mainWin.setTextBlockAttr(mainWin.bilProcStatusText, Visibility.Visible, postResult.httpStatusResult, Brushes.Red)

                    WriteLog(postResult.errors, False)

                    'reenable this sync button
                    mainWin.setVisBtn(mainWin.btnBilSetLastSync, Visibility.Visible)

                    'Hide progress bar
                    mainWin.setVisPrg(mainWin.bilPrg, Visibility.Hidden)

                    If singleSync Then
                        mainWin.enableSyncControls()
                    End If

                    If singleSync And blnAutoSyncEnabled Then
                        mainWin.resetAutoSync()
                    End If

                    Exit Sub
                End If
            End If
        Loop

        'Save the current sync date to the settings file
        bilQuery = Nothing
        ' iRecCountTotal includes deleted records, so a run that found only deletions still takes
        ' this branch and leaves the stored last sync unchanged.
        If iRecCountTotal > 0 Then
            mainWin.setCardBackground(mainWin.cardBil, True)

            'Set the global sync record count, update the badge counters, update progress bar
            mainWin.setQBPendingBadge(mainWin.badgeBilMods, badgeVisibility, iRecCountTotal)

            ' badgeVisibility is never assigned above, so the badge receives its default,
            ' Visibility.Visible, and shows the combined bill and delete total.
            mainWin.setMDIconAttr(mainWin.bilProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Check, Brushes.DarkGreen, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.bilProcStatusText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)
        Else
            ' Only a run that found nothing saves unixSyncStartTime as the new last sync for
            ' "last_sync_bil" here.
            setSyncTime(lastSyncKey, unixSyncStartTime, Visibility.Hidden)

            'Set the global sync record count, update the badge counters, update progress bar
            mainWin.setQBPendingBadge(mainWin.badgeBilMods, Visibility.Hidden, iRecCount)

            mainWin.setMDIconAttr(mainWin.bilProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Upload, Brushes.Blue, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.bilProcStatusText, Visibility.Visible, "", Brushes.Red)

            mainWin.setVisPrg(mainWin.bilPrg, Visibility.Hidden)
        End If

        'If autosyncing, kickstart the next part of the process to encompass qbwc
        If singleSync Then
            ' For standalone runs the final element starts processing of the whole job by jobId,
            ' whether or not bills were found.
            If blnIsFinalElement Then startJobProcessing(syncJob.jobId)

            ' When the final element found nothing in this run, the log notes it and
            ' MotherShipPing is called after job processing was started.
            If iRecCountTotal = 0 And blnIsFinalElement Then
                WriteLog("No records to process", False)

                MotherShipPing()
            End If
        End If

        ' Hides the progress bar on every path that reaches the end, including the branch that
        ' already hid it.
        mainWin.setVisPrg(mainWin.bilPrg, Visibility.Hidden)
    End Sub

End Module
End Namespace
