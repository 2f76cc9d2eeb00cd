' Pulls item changes out of QuickBooks through QBFC and sends them to the sync API as JSON. The
' one shared routine works out a start time from syncMain.last_sync, backed off by ten seconds.
' When that start time is more than a day past the floor date, it first queries deleted item list
' entries and uploads them at once as a batch flagged as deletes. It then asks for a metadata-only
' record estimate and walks an iterator over modified items in pages. Each page's JSON is saved
' locally under the current job ID, and the saved queue is uploaded in one pass. While it runs, it
' drives the item card's progress bar, icon and status text on syncMain.mainWin; the delete, page
' and upload error paths restore the controls and return early.
Imports System.Xml
Imports System.Windows
Imports System.Windows.Media
Imports Newtonsoft.Json
Namespace LordeVo
''' <summary>
''' This class handles syncing of items entered in QuickBooks to our
''' sync database via our API.
''' </summary>
Public NotInheritable Class ItemSync
    ''' <summary>
    ''' Key for this element in syncMain.dataElements, in the local page store and in the upload
    ''' queue.
    ''' </summary>
    Const elementName As String = "itm"
    ''' <summary>
    ''' blnSecondarySync keeps a single sync from opening a new job, so the current syncMain.syncJob
    ''' is reused. blnIsFinalElement makes a single sync start job processing at the end.
    ''' </summary>
    Public Shared Sub sync(Optional blnSecondarySync As Boolean = False, Optional blnIsFinalElement As Boolean = False)
        Dim lastSyncElement As String = "last_sync_itm"
        Dim lastSync As DateTime
        syncMain.mainWin.setVisPrg(syncMain.mainWin.itmPrg, Visibility.Visible)
        Dim txt As String = "Items: Getting changes from QB..."
        syncMain.mainWin.setMDIconAttr(syncMain.mainWin.itmProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudDownload, Brushes.Green, Visibility.Visible)
        syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.itmProcStatusText, Visibility.Visible, txt, Brushes.Gray)
        syncMain.WriteLog(txt, False)
        ' minDate is the floor for the start time. curDate is set to this same floor and is not
        ' the current time, so the day check below measures how far lastSync lies from the floor.
        Dim minDate As DateTime = DateTime.Parse("1980-01-01 00:00:00")
        Dim curDate As DateTime = minDate

        If syncMain.last_sync.ContainsKey(lastSyncElement) Then
            lastSync = syncMain.last_sync(lastSyncElement)
            ' Stepping back ten seconds makes the query pick up again changes stamped right at the
            ' previous cut-off; the clamp keeps the result at or above minDate.
            lastSync = DateAdd(DateInterval.Second, -10, lastSync)
            If lastSync < minDate Then
                lastSync = minDate
            End If
        Else
            ' A missing entry is seeded with minDate for later runs, and lastSync starts there too.
            syncMain.last_sync.Add(lastSyncElement, curDate)
            lastSync = curDate
        End If
        ' Captured before any query runs. It is sent to the API as lastSync and stored by
        ' setSyncTime when nothing was found, so the next run starts from the moment this one
        ' began.
        Dim intCurUnixTime As Integer = syncMain.UnixTime(Now)
        Dim reqSet As QBFC14Lib.IMsgSetRequest
        Dim RespSet As QBFC14Lib.IMsgSetResponse
        Dim Response As QBFC14Lib.IResponse
        Dim xmlString As String
        Dim xmlDoc As XmlDocument
        Dim intRecCount As Integer = 0
        Dim intRecCountBatch As Integer = 0
        Dim intRecCountDeletes As Integer = 0
        Dim strIteratorID As String = ""
        Dim ct As Integer = 0
        Dim blnMore As Boolean = True
        Dim JSONData As String = ""
        Dim dataValueKB As Integer = 0
        Dim startRec As Integer = 0

        ' Only a single sync that is not secondary creates a job; otherwise the job already in
        ' syncMain.syncJob receives the data.
        If syncMain.singleSync = True And blnSecondarySync = False Then
            syncMain.syncJob = syncMain.getNewSync(elementName)
        End If

        'Initialize the request
        syncMain.newSyncStarted = False
        reqSet = syncMain.SessionManager.CreateMsgSetRequest("US", syncMain.QBXMLMajorVersion, syncMain.QBXMLMinorVersion)
        ' roeContinue asks QuickBooks to keep processing the other requests in the set after one
        ' fails; errors are checked per response below.
        reqSet.Attributes.OnError = QBFC14Lib.ENRqOnError.roeContinue

        ' A first run has lastSync equal to curDate, so the difference is 0 and the delete query
        ' is skipped. Any stored time more than one day past the floor gives a difference above 1,
        ' and the delete query runs.
        If (Math.Abs(DateAndTime.DateDiff(DateInterval.Day, lastSync, curDate))) > 1 Then
            Dim rqDeleteChanges As QBFC14Lib.IListDeletedQuery = reqSet.AppendListDeletedQueryRq()
            With rqDeleteChanges
                .ListDelTypeList.Add(QBFC14Lib.ENListDelType.ldtItemService)
                .ListDelTypeList.Add(QBFC14Lib.ENListDelType.ldtItemDiscount)
                .ListDelTypeList.Add(QBFC14Lib.ENListDelType.ldtItemInventory)
                .ListDelTypeList.Add(QBFC14Lib.ENListDelType.ldtItemInventoryAssembly)
                .ListDelTypeList.Add(QBFC14Lib.ENListDelType.ldtItemNonInventory)
                .ListDelTypeList.Add(QBFC14Lib.ENListDelType.ldtItemOtherCharge)
                .DeletedDateRangeFilter.FromDeletedDate.SetValue(lastSync)
            End With
            Try
                RespSet = syncMain.SessionManager.DoRequests(reqSet)
                syncMain.mainWin.setMDIconAttr(syncMain.mainWin.itmProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudDownload, Brushes.Green, Visibility.Hidden)
                syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.itmProcStatusText, Visibility.Visible, "", Brushes.Black)

                ' VB's And binds tighter than Or, so this reads as (nonzero status and severity
                ' Error) or status 500.
                If RespSet.ResponseList.GetAt(0).StatusCode <> 0 And RespSet.ResponseList.GetAt(0).StatusSeverity = "Error" Or RespSet.ResponseList.GetAt(0).StatusCode = 500 Then
                    syncMain.WriteLog("Error: " & RespSet.ResponseList.GetAt(0).StatusMessage, False)
                    syncMain.mainWin.setVisBtn(syncMain.mainWin.btnItmSetLastSync, Visibility.Visible)
                    syncMain.mainWin.setVisPrg(syncMain.mainWin.itmPrg, Visibility.Hidden)
                    If syncMain.singleSync = True Then syncMain.mainWin.enableSyncControls()
                    If syncMain.singleSync = True And syncMain.blnAutoSyncEnabled = True Then syncMain.mainWin.resetAutoSync()
                    Return
                End If
                ' The whole response set is turned into XML, so the JSON carries the QBXML
                ' envelope as well as the deleted entries.
                xmlString = RespSet.ToXMLString()
                Response = RespSet.ResponseList.GetAt(0)
                Dim itemsDeleted As QBFC14Lib.IListDeletedRetList = Response.Detail
                ' If Detail is Nothing, reading Count throws, and the count is taken as zero.
                Try
                    intRecCountDeletes = itemsDeleted.Count
                Catch ex As Exception
                    intRecCountDeletes = 0
                End Try
                intRecCount += intRecCountDeletes
                syncMain.syncJobTotRecords += intRecCountDeletes
                If intRecCountDeletes > 0 Then
                    xmlDoc = New XmlDocument
                    xmlDoc.LoadXml(xmlString)
                    JSONData = JsonConvert.SerializeXmlNode(xmlDoc, Newtonsoft.Json.Formatting.None)
                    ' Integer kilobytes rounded with Math.Round's default banker's rounding. For
                    ' example, 1536 bytes is 1.5 and becomes 2, and 2560 bytes is 2.5 and also
                    ' becomes 2.
                    dataValueKB = Math.Round((System.Text.Encoding.ASCII.GetByteCount(JSONData) / 1024))
                    syncMain.WriteLog("Serialized " & intRecCountDeletes & " deleted records, " & dataValueKB & " kilobytes.", False)
                Else
                    syncMain.WriteLog("No deleted records found", False)
                End If
            Catch ex As Exception
                syncMain.WriteLog("Error: " & ex.Message, False)
                syncMain.mainWin.setVisBtn(syncMain.mainWin.btnItmSetLastSync, Visibility.Visible)
                syncMain.mainWin.setVisPrg(syncMain.mainWin.itmPrg, Visibility.Hidden)
                If syncMain.singleSync = True Then syncMain.mainWin.enableSyncControls()
                If syncMain.singleSync = True And syncMain.blnAutoSyncEnabled = True Then syncMain.mainWin.resetAutoSync()
                Return
            End Try
            If intRecCountDeletes > 0 Then
                Dim strUploadProcessTitle As String = "Uploading deletes..."
                syncMain.mainWin.setMDIconAttr(syncMain.mainWin.itmProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Green, Visibility.Visible)
                syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.itmProcStatusText, Visibility.Visible, strUploadProcessTitle, Brushes.Gray)
                ' Deletes go straight to the batch endpoint with isDeletes=true and their own size
                ' and count. They bypass the local queue used for modified items.
                Dim strAPI_Url As String = syncMain.syncAPIEndpoint & "qbItems/" & "batch?jobId=" & syncMain.syncJob.jobId & "&isSingle=" & syncMain.singleSync & "&dataSize=" & dataValueKB & "&lastSync=" & intCurUnixTime & "&recordCount=" & intRecCountDeletes & "&isDeletes=true"
                Dim postItems = syncMain.uploadData(strAPI_Url, JSONData, "Items")
                If postItems.success = False Then
                    syncMain.mainWin.setMDIconAttr(syncMain.mainWin.itmProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
                    syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.itmProcStatusText, Visibility.Visible, postItems.httpStatusResult, Brushes.Red)
                    syncMain.WriteLog(postItems.errors, False)
                    syncMain.mainWin.setVisBtn(syncMain.mainWin.btnItmSetLastSync, Visibility.Visible)
                    syncMain.mainWin.setVisPrg(syncMain.mainWin.itmPrg, Visibility.Hidden)
                    If syncMain.singleSync = True Then syncMain.mainWin.enableSyncControls()
                    If syncMain.singleSync = True And syncMain.blnAutoSyncEnabled = True Then syncMain.mainWin.resetAutoSync()
                    Return
                End If
            End If
        End If

        ' The same request set is reused, so the delete request has to be cleared before the item
        ' query is appended.
        reqSet.ClearRequests()
        ' This first item query returns only metadata, which gives an estimated count for the log.
        ' Any exception from it is swallowed, and the paged query still runs.
        Dim itemQuery As QBFC14Lib.IItemQuery = reqSet.AppendItemQueryRq()
        With itemQuery
            .ORListQuery.ListFilter.ActiveStatus.SetValue(QBFC14Lib.ENActiveStatus.asAll)
            .ORListQuery.ListFilter.FromModifiedDate.SetValue(lastSync)
            .metaData.SetValue(QBFC14Lib.ENmetaData.mdMetaDataOnly)
        End With
        Try
            RespSet = syncMain.SessionManager.DoRequests(reqSet)
            Response = RespSet.ResponseList.GetAt(0)
            With Response
                If .StatusCode <> 0 And .StatusSeverity = "Error" Or .StatusCode = 500 Then
                    syncMain.WriteLog("Error: " & Response.StatusMessage, False)
                Else
                    syncMain.WriteLog("Estimated total records to return: " & Response.retCount, False)
                End If
            End With
        Catch ex As Exception
        End Try
        reqSet.ClearRequests()
        itemQuery = reqSet.AppendItemQueryRq()
        With itemQuery
            .ORListQuery.ListFilter.ActiveStatus.SetValue(QBFC14Lib.ENActiveStatus.asAll)
            .ORListQuery.ListFilter.FromModifiedDate.SetValue(lastSync)
            ' maxQBRecCount sets the page size; QuickBooks returns at most that many items per
            ' iterator call.
            .ORListQuery.ListFilter.MaxReturned.SetValue(syncMain.maxQBRecCount)
            ' Owner ID "0" asks QuickBooks to include public data extensions with each item.
            .OwnerIDList.Add("0")
            ' itStart opens a new iterator. The response's iteratorID and iteratorRemainingCount
            ' drive the loop below.
            .iterator.SetValue(QBFC14Lib.ENiterator.itStart)
            .metaData.SetValue(QBFC14Lib.ENmetaData.mdMetaDataAndResponseData)
        End With
        Try
            RespSet = syncMain.SessionManager.DoRequests(reqSet)
            Response = RespSet.ResponseList.GetAt(0)
            With Response
                If .StatusCode <> 0 And .StatusSeverity = "Error" Or .StatusCode = 500 Then
                    syncMain.WriteLog("Error: " & .StatusMessage, False)
                    blnMore = False
                    syncMain.mainWin.setVisBtn(syncMain.mainWin.btnItmSetLastSync, Visibility.Visible)
                    syncMain.mainWin.setVisPrg(syncMain.mainWin.itmPrg, Visibility.Hidden)
                    If syncMain.singleSync = True Then syncMain.mainWin.enableSyncControls()
                    If syncMain.singleSync = True And syncMain.blnAutoSyncEnabled = True Then syncMain.mainWin.resetAutoSync()
                    Exit Sub
                Else
                    ' strIteratorID holds the iterator ID for the next batch.
                    strIteratorID = .iteratorID
                    ' A remaining count of 0 means this first page held everything, so the loop is
                    ' skipped.
                    ct = .iteratorRemainingCount
                End If
                If ct = 0 Then
                    blnMore = False
                End If
            End With
            xmlString = RespSet.ToXMLString()
            Dim items As QBFC14Lib.IORItemRetList = Response.Detail
            Try
                intRecCountBatch = items.Count
            Catch ex As Exception
                intRecCountBatch = 0
            End Try
            intRecCount += intRecCountBatch
            syncMain.syncJobTotRecords += intRecCountBatch
            If intRecCountBatch > 0 Then
                xmlDoc = New XmlDocument
                xmlDoc.LoadXml(xmlString)
                JSONData = JsonConvert.SerializeXmlNode(xmlDoc, Newtonsoft.Json.Formatting.None)
                ' Each page is stored locally under the job ID and element name for the queued
                ' upload later. startRec is still 0 here and is never changed.
                syncMain.saveDataLocal(syncMain.syncJob.jobId, elementName, JSONData, startRec, intRecCountBatch)
                dataValueKB = Math.Round((System.Text.Encoding.ASCII.GetByteCount(JSONData) / 1024))
                syncMain.WriteLog("Serialized " & intRecCountBatch & " " & syncMain.dataElements(elementName).description & " records, " & dataValueKB & " kilobytes. " & ct & " to go!", False)
            Else
                syncMain.WriteLog("No records found", False)
            End If

            syncMain.mainWin.setMDIconAttr(syncMain.mainWin.itmProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudDownload, Brushes.Green, Visibility.Hidden)
            syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.itmProcStatusText, Visibility.Visible, "", Brushes.Black)
        Catch ex As Exception
            syncMain.WriteLog("Error: " & ex.Message, False)
            syncMain.mainWin.setVisBtn(syncMain.mainWin.btnItmSetLastSync, Visibility.Visible)
            syncMain.mainWin.setVisPrg(syncMain.mainWin.itmPrg, Visibility.Hidden)
            If syncMain.singleSync = True Then syncMain.mainWin.enableSyncControls()
            If syncMain.singleSync = True And syncMain.blnAutoSyncEnabled = True Then syncMain.mainWin.resetAutoSync()
            blnMore = False
            Return
        End Try
        ' The same itemQuery object is still in reqSet. Switching it to itContinue with the last
        ' iteratorID fetches the next page, and each response's ID replaces the previous one.
        While blnMore
            With itemQuery
                .iteratorID.SetValue(strIteratorID)
                .iterator.SetValue(QBFC14Lib.ENiterator.itContinue)
            End With
            Try
                RespSet = syncMain.SessionManager.DoRequests(reqSet)
                Response = RespSet.ResponseList.GetAt(0)
                With Response
                    If .StatusCode <> 0 And .StatusSeverity = "Error" Or .StatusCode = 500 Then
                        syncMain.WriteLog("Error: " & .StatusMessage, False)
                        blnMore = False
                        syncMain.mainWin.setVisBtn(syncMain.mainWin.btnItmSetLastSync, Visibility.Visible)
                        syncMain.mainWin.setVisPrg(syncMain.mainWin.itmPrg, Visibility.Hidden)
                        If syncMain.singleSync = True Then syncMain.mainWin.enableSyncControls()
                        If syncMain.singleSync = True And syncMain.blnAutoSyncEnabled = True Then syncMain.mainWin.resetAutoSync()
                        Exit Sub
                    End If
                    strIteratorID = .iteratorID
                    ct = .iteratorRemainingCount
                    If ct = 0 Then
                        blnMore = False
                    End If
                End With
                xmlString = RespSet.ToXMLString()
                Dim items As QBFC14Lib.IORItemRetList = Response.Detail
                ' Reset before reading Count so that a Count that throws records zero for this
                ' page, not the previous page's figure.
                intRecCountBatch = 0
                Try
                    intRecCountBatch = items.Count
                Catch ex As Exception
                End Try
                intRecCount += intRecCountBatch
                syncMain.syncJobTotRecords += intRecCountBatch
                If intRecCountBatch > 0 Then
                    xmlDoc = New XmlDocument
                    xmlDoc.LoadXml(xmlString)
                    JSONData = JsonConvert.SerializeXmlNode(xmlDoc, Newtonsoft.Json.Formatting.None)
                    syncMain.saveDataLocal(syncMain.syncJob.jobId, elementName, JSONData, startRec, intRecCountBatch)
                    dataValueKB = Math.Round((System.Text.Encoding.ASCII.GetByteCount(JSONData) / 1024))
                    syncMain.WriteLog("Serialized " & intRecCountBatch & " " & syncMain.dataElements(elementName).description & " records, " & dataValueKB & " kilobytes. " & ct & " to go!", False)
                Else
                    syncMain.WriteLog("No records found", False)
                End If

                syncMain.mainWin.setMDIconAttr(syncMain.mainWin.itmProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudDownload, Brushes.Green, Visibility.Hidden)
                syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.itmProcStatusText, Visibility.Visible, "", Brushes.Black)
            Catch ex As Exception
                syncMain.WriteLog("Error: " & ex.Message, False)
                syncMain.mainWin.setVisBtn(syncMain.mainWin.btnItmSetLastSync, Visibility.Visible)
                syncMain.mainWin.setVisPrg(syncMain.mainWin.itmPrg, Visibility.Hidden)
                If syncMain.singleSync = True Then syncMain.mainWin.enableSyncControls()
                If syncMain.singleSync = True And syncMain.blnAutoSyncEnabled = True Then syncMain.mainWin.resetAutoSync()
                blnMore = False
                Return
            End Try
        End While
        itemQuery = Nothing
        ' intRecCount includes the deletes already uploaded, so they are subtracted. For example,
        ' 3 deletes and 250 modified items give 253, and 250 are sent through the queue.
        If (intRecCount - intRecCountDeletes) > 0 Then
            Dim strUploadProcessTitle As String = "Uploading data..."
            syncMain.mainWin.setMDIconAttr(syncMain.mainWin.itmProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Green, Visibility.Visible)
            syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.itmProcStatusText, Visibility.Visible, strUploadProcessTitle, Brushes.Gray)
            Dim strAPI_Url As String = syncMain.syncAPIEndpoint & "qbItems/" & "batch?jobId=" & syncMain.syncJob.jobId & "&lastSync=" & intCurUnixTime & "&isSingle=" & syncMain.singleSync
            ' uploadDataFromLocalQueue sends the pages saved under this job ID and element name.
            ' The last argument is only the descriptive label with the item count.
            Dim postItems = syncMain.uploadDataFromLocalQueue(syncMain.syncJob.jobId, strAPI_Url, elementName, (intRecCount - intRecCountDeletes) & " " & syncMain.dataElements(elementName).descriptionPlural)
            If postItems.success = False Then
                syncMain.mainWin.setMDIconAttr(syncMain.mainWin.itmProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
                syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.itmProcStatusText, Visibility.Visible, postItems.httpStatusResult, Brushes.Red)
                syncMain.WriteLog(postItems.errors, False)
                syncMain.mainWin.setVisBtn(syncMain.mainWin.btnItmSetLastSync, Visibility.Visible)
                syncMain.mainWin.setVisPrg(syncMain.mainWin.itmPrg, Visibility.Hidden)
                If syncMain.singleSync = True Then syncMain.mainWin.enableSyncControls()
                If syncMain.singleSync = True And syncMain.blnAutoSyncEnabled = True Then syncMain.mainWin.resetAutoSync()
                Return
            End If
        End If

        ' badgeVisibility is never assigned, so it holds the enum's default value,
        ' Visibility.Visible.
        Dim badgeVisibility As Visibility
        ' Any record, deletes included, leaves the card marked pending, and the sync time is not
        ' stored on this path. Only a run that finds nothing records intCurUnixTime through
        ' setSyncTime.
        If intRecCount > 0 Then
            syncMain.mainWin.setCardBackground(syncMain.mainWin.cardItm, True)
            syncMain.mainWin.setQBPendingBadge(syncMain.mainWin.badgeItmMods, badgeVisibility, intRecCount)
            syncMain.mainWin.setMDIconAttr(syncMain.mainWin.itmProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudAlert, Brushes.DarkGreen, Visibility.Visible)
            syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.itmProcStatusText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)
        Else
            syncTimes.setSyncTime(lastSyncElement, intCurUnixTime, Visibility.Hidden)
            ' On this path intRecCount is 0, so the last batch count passed here is also 0.
            syncMain.mainWin.setQBPendingBadge(syncMain.mainWin.badgeItmMods, Visibility.Hidden, intRecCountBatch)
            syncMain.mainWin.setMDIconAttr(syncMain.mainWin.itmProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
            syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.itmProcStatusText, Visibility.Visible, "", Brushes.Red)
            syncMain.mainWin.setVisPrg(syncMain.mainWin.itmPrg, Visibility.Hidden)
        End If
        If syncMain.singleSync = True Then
            ' Only the final element in a single sync starts server-side processing of the job, so
            ' earlier elements can add their data to the same job first.
            If blnIsFinalElement Then syncMain.startJobProcessing(syncMain.syncJob.jobId)
            If intRecCount = 0 And blnIsFinalElement Then
                syncMain.WriteLog("No records to process", False)
                ' When the final element found nothing at all, a ping to the server follows the
                ' log message.
                checkConnection.MotherShipPing()
            End If
        End If
        ' Hides the progress bar on every path that reaches the end, including the pending case,
        ' which leaves it visible above.
        syncMain.mainWin.setVisPrg(syncMain.mainWin.itmPrg, Visibility.Hidden)
    End Sub
End Class
End Namespace
