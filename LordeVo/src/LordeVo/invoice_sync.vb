' Moves invoices between QuickBooks Desktop and a remote sync API in both directions.
' sync_invoices handles the outbound path. It works out a start date from the stored last sync
' time and the data_months window, then queries QuickBooks for deleted invoices and uploads them
' at once. It then pages through changed invoices with an iterator, queues each page locally as
' JSON, and uploads the whole queue in one call at the end. inboundSync handles the inbound path:
' it fetches invoices from the API, adds each flagged one to QuickBooks through invoiceAdd, and
' then portalFeedback posts the new QuickBooks IDs back to the API. invoiceAdd and portalFeedback
' share invUpdateItems, which grows across calls and is emptied only after the API answers 204.
Imports Newtonsoft.Json
Imports System.IO
Imports System.Net
Imports System.Windows
Imports System.Windows.Media
Imports System.Xml
Imports QBFC14Lib
Imports Galdetec.Data
Imports Galdetec.Data.App
Imports Galdetec.Data.Integrations.Accounting.QBD
Imports Galdetec.Data.Integrations.Accounting.QBD.Sync

Namespace LordeVo
Module invoice_sync

    ''' <summary>
    ''' Invoices added to QuickBooks that are waiting to be reported to the API. The list is
    ''' module-level, so after a failed portalFeedback its entries stay and are sent again, together
    ''' with new ones, by a later inboundSync that gets past its early exit.
    ''' </summary>
    Private invUpdateItems As New List(Of UpdateItem)
    ''' <summary>
    ''' Key into dataElements, and the element name passed to uploadDataFromLocalQueue; the literal
    ''' "inv" used elsewhere in this module is the same value.
    ''' </summary>
    Private elementName As String = "inv"

    ''' <summary>
    ''' Outbound invoice sync. blnSecondarySync stops a new sync job from being created, so the
    ''' syncJob already held in shared state is reused. blnIsFinalElement, in single-sync mode, lets
    ''' this run start job processing. Every failure path shows btnInvSetLastSync, hides the
    ''' progress indicator and, in single-sync mode, re-enables the sync controls and resets auto
    ''' sync before returning, without this method moving the stored sync time.
    ''' </summary>
    Public Sub sync_invoices(ByVal blnSecondarySync As Boolean, ByVal blnIsFinalElement As Boolean)
        Dim syncKey As String = "last_sync_inv"
        mainWin.setVisPrg(mainWin.invPrg, Visibility.Visible)
        Dim procStatusText As String = "Invoices: Getting changes from QB..."
        mainWin.setMDIconAttr(mainWin.invProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CircleSlice3, Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.invProcStatusText, Visibility.Visible, procStatusText, Brushes.Gray)
        WriteLog(procStatusText)

        Dim last_sync_date As Date
        Dim blnFirstSync As Boolean = False
        ' Start of the data window, at the current clock time data_months months ago; no query
        ' here reaches further back than this.
        Dim dataMonthsSetting As Date = DateAdd(DateInterval.Month, -data_months, Now())
        Dim dataMonthDate As Date = dataMonthsSetting

        If last_sync.ContainsKey(syncKey) Then
            last_sync_date = last_sync(syncKey)
            ' Steps back 10 seconds so invoices modified just before the stored time are fetched
            ' again: a stored 10:00:00 gives a query from 09:59:50. Records in that overlap can
            ' come back in two runs.
            last_sync_date = DateAdd(DateInterval.Second, -10, last_sync_date)

            ' Clamps the start date to the window, so an old stored time never pulls more history
            ' than data_months allows.
            If last_sync_date < dataMonthsSetting Then
                last_sync_date = dataMonthsSetting
            End If
        Else
            ' Seeds the key with the window start, and this run starts from it too.
            last_sync.Add(syncKey, dataMonthDate)
            last_sync_date = dataMonthDate
        End If

        ' True on the first run or when the stored time was clamped to the window start. In that
        ' case the queries below filter by transaction date instead of modified date.
        If last_sync_date = dataMonthDate Then
            blnFirstSync = True
        End If


        ' Captured before any query runs. This is the value later stored as the last sync and sent
        ' as lastSync, so invoices changed while this run is under way still fall after the stored
        ' time on the next run.
        Dim syncThruUnixTime As Integer = UnixTime(Now())
        Dim responseXML As String

        'Deleted Query
        Dim inv_deleted_count As Integer = 0

        'Invoice Query
        Dim inv_total_count As Integer = 0
        Dim inv_count As Integer = 0
        Dim inv_iterator_id As String = ""
        Dim inv_iterator_remainder As Integer = 0
        Dim run_query As Boolean = True
        Dim serialized_json As String = ""
        Dim dataSize As Integer = 0
        Dim last_record_serialized As Integer = 0

        ' A new job is created only for a single-element sync that is not a secondary call;
        ' otherwise this element's data goes to the shared syncJob.
        If singleSync And blnSecondarySync = False Then
            syncJob = getNewSync(elementName)
        End If

        newSyncStarted = False

        ' One request set is reused for the deleted, count and invoice queries. ClearRequests
        ' between them keeps each DoRequests call to a single request, which is why every response
        ' is read at index 0. roeContinue tells QuickBooks to carry on with later requests in a
        ' set after an error.
        Dim requestMsgSet As IMsgSetRequest = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue

        Dim iconVis As Visibility
        'Deleted Queries
        Dim del_Qrs As ITxnDeletedQuery
        ' Deleted invoices are queried only when the start date is more than a day away from the
        ' window start. A first run or a run clamped to the window start skips this query.
        If Math.Abs(DateDiff(DateInterval.Day, last_sync_date, dataMonthsSetting)) > 1 Then
            del_Qrs = requestMsgSet.AppendTxnDeletedQueryRq
            With del_Qrs
                .TxnDelTypeList.Add(ENTxnDelType.tdtInvoice)
                ' Asks only for invoices deleted on or after the start date.
                .DeletedDateRangeFilter.FromDeletedDate.SetValue(last_sync_date)
            End With
            del_Qrs = Nothing

            Dim resp As IMsgSetResponse

            Try
                resp = SessionManager.DoRequests(requestMsgSet)
                mainWin.setMDIconAttr(mainWin.invProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CircleSlice3, Brushes.Green, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.invProcStatusText, Visibility.Visible, "", Brushes.Black)
                ' Failure is a nonzero code with severity Error, or code 500. A nonzero code with
                ' any other severity is treated as success.
                If (resp.ResponseList.GetAt(0).StatusCode <> 0 And resp.ResponseList.GetAt(0).StatusSeverity = "Error") Or resp.ResponseList.GetAt(0).StatusCode = 500 Then
                    WriteLog("Error: " & resp.ResponseList.GetAt(0).StatusMessage)
                    mainWin.setVisBtn(mainWin.btnInvSetLastSync, Visibility.Visible)
                    mainWin.setVisPrg(mainWin.invPrg, Visibility.Hidden)
                    If singleSync Then
                        mainWin.enableSyncControls()
                    End If
                    If singleSync And blnAutoSyncEnabled Then
                        mainWin.resetAutoSync()
                    End If
                    Exit Sub
                Else
                    ' The whole response set, not just the deleted list, is turned into JSON for
                    ' the upload.
                    responseXML = resp.ToXMLString()

                    Dim resp1 As IResponse = resp.ResponseList.GetAt(0)
                    'Get Deleted count
                    Dim deletedResponseList As ITxnDeletedRetList = resp1.Detail
                    ' When the response carries no detail list, reading Count throws and the count
                    ' falls back to 0.
                    Try
                        inv_deleted_count = deletedResponseList.Count
                    Catch ex As Exception
                        inv_deleted_count = 0
                    End Try
                    ' Deletes count toward inv_total_count, so deletes alone still mark the job
                    ' pending at the end. The final upload subtracts them because they have
                    ' already been sent below.
                    inv_total_count += inv_deleted_count
                    syncJobTotRecords += inv_deleted_count
                    If inv_deleted_count > 0 Then
                        Dim xmlDoc As New XmlDocument
                        xmlDoc.LoadXml(responseXML)

                        serialized_json = JsonConvert.SerializeXmlNode(xmlDoc, Newtonsoft.Json.Formatting.None)

                        ' Size in kilobytes, rounded by Math.Round's default banker's rounding:
                        ' 2,560 bytes gives 2.5, which becomes 2, and 3,584 bytes gives 3.5, which
                        ' becomes 4.
                        dataSize = Math.Round((System.Text.Encoding.ASCII.GetByteCount(serialized_json) / 1024), 0)

                        WriteLog("Serialized " & inv_deleted_count & " deleted records, " & dataSize & " kilobytes.")

                    Else
                        WriteLog("No deleted records found")
                    End If

                End If
            Catch ex As Exception
                WriteLog("Error: " & ex.Message)
                mainWin.setVisBtn(mainWin.btnInvSetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.invPrg, Visibility.Hidden)
                If singleSync Then
                    mainWin.enableSyncControls()
                End If
                If singleSync And blnAutoSyncEnabled Then
                    mainWin.resetAutoSync()
                End If
                Exit Sub
            End Try

            If inv_deleted_count > 0 Then
                Dim qbpMsg As String = "Uploading deletes..."
                mainWin.setMDIconAttr(mainWin.invProcIcon, MaterialDesignThemes.Wpf.PackIconKind.FileUploadOutline, Brushes.Green, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.invProcStatusText, Visibility.Visible, qbpMsg, Brushes.Gray)
                ' Deletes go straight to the API in their own call, flagged with isDeletes=true
                ' and carrying their count and size, instead of going through the local queue used
                ' for changed invoices.
                Dim uploadEndpoint As String = syncAPIEndpoint & "qbInvoices?jobId=" & syncJob.jobId _
                    & "&isSingle=" & singleSync _
                    & "&dataSize=" & dataSize _
                    & "&lastSync=" & syncThruUnixTime _
                    & "&recordCount=" & inv_deleted_count _
                    & "&isDeletes=true"

                Dim delResponse As PostResult = uploadData(uploadEndpoint, serialized_json, "Invoices")

                ' A failed delete upload returns before any invoice query runs, so no changed
                ' invoices are queued in this run.
                If delResponse.success = False Then
                    mainWin.setMDIconAttr(mainWin.invProcIcon, MaterialDesignThemes.Wpf.PackIconKind.FileUploadOutline, Brushes.Blue, Visibility.Hidden)
                    mainWin.setTextBlockAttr(mainWin.invProcStatusText, Visibility.Visible, delResponse.httpStatusResult, Brushes.Red)
                    WriteLog(delResponse.errors)
                    mainWin.setVisBtn(mainWin.btnInvSetLastSync, Visibility.Visible)
                    mainWin.setVisPrg(mainWin.invPrg, Visibility.Hidden)
                    If singleSync Then
                        mainWin.enableSyncControls()
                    End If
                    If singleSync And blnAutoSyncEnabled Then
                        mainWin.resetAutoSync()
                    End If
                    Exit Sub
                End If
            End If

        End If 'Deleted Qrs

        ' Drops the deleted query so it is not sent again with the invoice queries.
        requestMsgSet.ClearRequests()

        Dim inv_Q As IInvoiceQuery = requestMsgSet.AppendInvoiceQueryRq()

        With inv_Q
            ' Normal runs filter by modified date, which also catches edits to invoices dated long
            ' ago. A first or clamped run filters by transaction date, so only invoices dated
            ' inside the window come back.
            If blnFirstSync = False Then
                .ORInvoiceQuery.InvoiceFilter.ORDateRangeFilter.ModifiedDateRangeFilter.FromModifiedDate.SetValue(last_sync_date)
            Else
                .ORInvoiceQuery.InvoiceFilter.ORDateRangeFilter.TxnDateRangeFilter.ORTxnDateRangeFilter.TxnDateFilter.FromTxnDate.SetValue(last_sync_date)
            End If
            ' Metadata only: QuickBooks returns just the count of matching invoices as retCount,
            ' which is used only for the log line below.
            .metaData.SetValue(ENmetaData.mdMetaDataOnly)

        End With

        Dim stat_resp As IMsgSetResponse

        ' Any failure of the count query, thrown or reported, is only logged or ignored, and the
        ' sync carries on to the paged query.
        Try
            stat_resp = SessionManager.DoRequests(requestMsgSet)
            Dim statusResp As IResponse = stat_resp.ResponseList.GetAt(0)
            If (statusResp.StatusCode <> 0 And statusResp.StatusSeverity = "Error") Or statusResp.StatusCode = 500 Then
                WriteLog("Error: " & statusResp.StatusMessage)
            Else
                WriteLog("Estimated total records to return: " & statusResp.retCount)
            End If

        Catch ex As Exception

        End Try


        ' Removes the count query. A fresh invoice query is appended next, and that same object is
        ' reused for every later page.
        requestMsgSet.ClearRequests()

        inv_Q = requestMsgSet.AppendInvoiceQueryRq()

        With inv_Q

            'Set the Modified Date Filter
            If blnFirstSync = False Then
                .ORInvoiceQuery.InvoiceFilter.ORDateRangeFilter.ModifiedDateRangeFilter.FromModifiedDate.SetValue(last_sync_date)
            Else
                .ORInvoiceQuery.InvoiceFilter.ORDateRangeFilter.TxnDateRangeFilter.ORTxnDateRangeFilter.TxnDateFilter.FromTxnDate.SetValue(last_sync_date)
            End If

            'Set Include Line Items
            .IncludeLineItems.SetValue(True)
            .IncludeLinkedTxns.SetValue(True)

            'Set Max Records Returned
            .ORInvoiceQuery.InvoiceFilter.MaxReturned.SetValue(maxQBRecCount)

            ' Adds owner ID 0 so that owner's custom field values are returned with each invoice.
            .OwnerIDList.Add("0")

            'Set Iterators
            .iterator.SetValue(ENiterator.itStart)

        End With

        Dim response As IMsgSetResponse

        Try
            response = SessionManager.DoRequests(requestMsgSet)
            Dim qb_resp As IResponse = response.ResponseList.GetAt(0)
            Dim resp As IInvoiceRetList

            If (qb_resp.StatusCode <> 0 And qb_resp.StatusSeverity = "Error") Or qb_resp.StatusCode = 500 Then
                WriteLog("Error: " & qb_resp.StatusMessage)
                run_query = False
                mainWin.setVisBtn(mainWin.btnInvSetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.invPrg, Visibility.Hidden)
                If singleSync Then
                    mainWin.enableSyncControls()
                End If
                If singleSync And blnAutoSyncEnabled Then
                    mainWin.resetAutoSync()
                End If
                Exit Sub
            Else
                ' itStart opened an iterator. QuickBooks answers with an iteratorID and the number
                ' of records still waiting, and each later page must send that ID back with
                ' itContinue.
                inv_iterator_id = qb_resp.iteratorID
                inv_iterator_remainder = qb_resp.iteratorRemainingCount

                ' A remainder of 0 means the first page held everything, so the loop below never
                ' runs.
                If inv_iterator_remainder = 0 Then
                    run_query = False
                End If
            End If

            responseXML = response.ToXMLString()
            resp = qb_resp.Detail

            Try
                inv_count = resp.Count
            Catch ex As Exception
                inv_count = 0
            End Try
            inv_total_count += inv_count
            syncJobTotRecords += inv_count

            If run_query = True Then
                ' The bar shows this page against this page plus what remains, not a running
                ' total. With 1,200 invoices and a page size of 500, it shows 500 of 1,200, then
                ' 500 of 700, and the last page hides it.
                mainWin.setProgressBarAttr(mainWin.pbarInv, inv_count, inv_count + inv_iterator_remainder, Visibility.Visible, Brushes.Green)
            Else
                mainWin.setProgressBarAttr(mainWin.pbarInv, 0, 0, Visibility.Hidden, Brushes.Green)
            End If


            If inv_count > 0 Then
                Dim xmlDoc As New XmlDocument
                xmlDoc.LoadXml(responseXML)

                ' Pages pile up in the local queue under this job's ID; nothing reaches the API
                ' until uploadDataFromLocalQueue runs after the loop.
                serialized_json = JsonConvert.SerializeXmlNode(xmlDoc, Newtonsoft.Json.Formatting.None)
                'Save to the local queue
                saveDataLocal(syncJob.jobId, "inv", serialized_json, last_record_serialized, inv_count)

                dataSize = Math.Round((System.Text.Encoding.ASCII.GetByteCount(serialized_json) / 1024), 0)

                WriteLog("Serialized " & inv_count & " " & dataElements("inv").description & " records, " & dataSize & " kilobytes. " & inv_iterator_remainder & " to go!")

            Else
                WriteLog("No records found")
            End If

            mainWin.setMDIconAttr(mainWin.invProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CircleSlice3, Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.invProcStatusText, Visibility.Visible, "", Brushes.Black)

        Catch ex As Exception
            WriteLog("Error: " & ex.Message)
            mainWin.setVisBtn(mainWin.btnInvSetLastSync, Visibility.Visible)
            mainWin.setVisPrg(mainWin.invPrg, Visibility.Hidden)
            If singleSync Then
                mainWin.enableSyncControls()
            End If
            If singleSync And blnAutoSyncEnabled Then
                mainWin.resetAutoSync()
            End If
            run_query = False
            Exit Sub
        End Try

        If inv_count > 0 Then
            'upload on last loop to avoid duplicate data
        End If

        ' Each pass changes the iterator fields on inv_Q, which requestMsgSet still holds, so
        ' DoRequests sends the next page. The loop ends when QuickBooks reports nothing remaining,
        ' and any error returns from the method.
        While run_query = True

            With inv_Q
                .IncludeLinkedTxns.SetValue(True)
                .IncludeLineItems.SetValue(True)
                ' The ID from the previous response ties this request to the same result set.
                .iteratorID.SetValue(inv_iterator_id)
                .iterator.SetValue(ENiterator.itContinue)
            End With

            Try
                response = SessionManager.DoRequests(requestMsgSet)

                'This is the response if it's just a query request.  No updates were done.
                Dim qb_resp As IResponse = response.ResponseList.GetAt(0)
                Dim resp As IInvoiceRetList

                If (qb_resp.StatusCode <> 0 And qb_resp.StatusSeverity = "Error") Or qb_resp.StatusCode = 500 Then
                    WriteLog("Error: " & qb_resp.StatusMessage)
                    run_query = False
                    mainWin.setVisBtn(mainWin.btnInvSetLastSync, Visibility.Visible)
                    mainWin.setVisPrg(mainWin.invPrg, Visibility.Hidden)
                    If singleSync Then
                        mainWin.enableSyncControls()
                    End If
                    If singleSync And blnAutoSyncEnabled Then
                        mainWin.resetAutoSync()
                    End If
                    Exit Sub
                Else
                    inv_iterator_id = qb_resp.iteratorID
                    inv_iterator_remainder = qb_resp.iteratorRemainingCount

                    If inv_iterator_remainder = 0 Then
                        run_query = False
                    End If
                End If

                responseXML = response.ToXMLString()
                resp = qb_resp.Detail

                ' Reset first, so a page whose detail list cannot be read counts as 0 instead of
                ' repeating the previous page's count.
                inv_count = 0
                Try
                    inv_count = resp.Count
                Catch ex As Exception

                End Try
                inv_total_count += inv_count
                syncJobTotRecords += inv_count


                If run_query = True Then
                    mainWin.setProgressBarAttr(mainWin.pbarInv, inv_count, inv_count + inv_iterator_remainder, Visibility.Visible, Brushes.Green)
                Else
                    mainWin.setProgressBarAttr(mainWin.pbarInv, 0, 0, Visibility.Hidden, Brushes.Green)
                End If

                If inv_count > 0 Then
                    Dim xmlDoc As New XmlDocument
                    xmlDoc.LoadXml(responseXML)

                    serialized_json = JsonConvert.SerializeXmlNode(xmlDoc, Newtonsoft.Json.Formatting.None)
                    'Save to the local queue
                    saveDataLocal(syncJob.jobId, "inv", serialized_json, last_record_serialized, inv_count)

                    dataSize = Math.Round((System.Text.Encoding.ASCII.GetByteCount(serialized_json) / 1024), 0)

                    WriteLog("Serialized " & inv_count & " " & dataElements("inv").description & " records, " & dataSize & " kilobytes. " & inv_iterator_remainder & " to go!")

                Else
                    WriteLog("No records found")
                End If

                mainWin.setMDIconAttr(mainWin.invProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CircleSlice3, Brushes.Green, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.invProcStatusText, Visibility.Visible, "", Brushes.Black)

            Catch ex As Exception
                WriteLog("Error: " & ex.Message)
                mainWin.setVisBtn(mainWin.btnInvSetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.invPrg, Visibility.Hidden)
                If singleSync Then
                    mainWin.enableSyncControls()
                End If
                If singleSync And blnAutoSyncEnabled Then
                    mainWin.resetAutoSync()
                End If
                run_query = False
                Exit Sub
            End Try


            If inv_count > 0 Then
                'upload on last loop to avoid duplicate data
            End If


        End While

        inv_Q = Nothing

        ' Changed invoices are the total minus deletes, which were uploaded earlier. With 3
        ' deletes and no changed invoices the total is 3, and this upload is skipped.
        If inv_total_count - inv_deleted_count > 0 Then
            'Upload to API
            Dim qbpMsg As String = "Uploading data..."
            mainWin.setMDIconAttr(mainWin.invProcIcon, MaterialDesignThemes.Wpf.PackIconKind.FileUploadOutline, Brushes.Green, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.invProcStatusText, Visibility.Visible, qbpMsg, Brushes.Gray)
            ' Unlike the deletes URL, this one carries no record count or size; the queued pages
            ' for syncJob.jobId supply the data.
            Dim uploadEndpoint As String = syncAPIEndpoint & "qbInvoices?jobId=" & syncJob.jobId _
                    & "&lastSync=" & syncThruUnixTime _
                    & "&isSingle=" & singleSync

            Dim response1 As PostResult = uploadDataFromLocalQueue(syncJob.jobId, uploadEndpoint, elementName, inv_count & " " & dataElements("inv").descriptionPlural)

            If response1.success = False Then
                mainWin.setMDIconAttr(mainWin.invProcIcon, MaterialDesignThemes.Wpf.PackIconKind.FileUploadOutline, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.invProcStatusText, Visibility.Visible, response1.httpStatusResult, Brushes.Red)
                WriteLog(response1.errors)
                mainWin.setVisBtn(mainWin.btnInvSetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.invPrg, Visibility.Hidden)
                If singleSync Then
                    mainWin.enableSyncControls()
                End If
                If singleSync And blnAutoSyncEnabled Then
                    mainWin.resetAutoSync()
                End If
                Exit Sub
            End If
        End If

        ' Any record, whether a delete or a change, leaves the job pending, and this method does
        ' not touch the stored sync time. Only a run that found nothing advances syncKey to
        ' syncThruUnixTime.
        If inv_total_count > 0 Then
            mainWin.setCardBackground(mainWin.cardInv, True)
            ' iconVis was never assigned, so it passes Visibility's default value, Visible.
            mainWin.setQBPendingBadge(mainWin.badgeInvMods, iconVis, inv_total_count)
            mainWin.setMDIconAttr(mainWin.invProcIcon, MaterialDesignThemes.Wpf.PackIconKind.PendingOutline, Brushes.DarkGreen, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.invProcStatusText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)
        Else

            'No records found, set last sync time
            setSyncTime(syncKey, syncThruUnixTime, Visibility.Hidden)
            mainWin.setQBPendingBadge(mainWin.badgeInvMods, Visibility.Hidden, inv_count)
            mainWin.setMDIconAttr(mainWin.invProcIcon, MaterialDesignThemes.Wpf.PackIconKind.FileUploadOutline, Brushes.Blue, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.invProcStatusText, Visibility.Visible, "", Brushes.Red)
            mainWin.setVisPrg(mainWin.invPrg, Visibility.Hidden)
        End If

        ' In single-sync mode, the final element hands the job to startJobProcessing even when
        ' this element found nothing. When this element found no records at all, the run also logs
        ' that and calls MotherShipPing.
        If singleSync Then
            If blnIsFinalElement Then
                startJobProcessing(syncJob.jobId)
            End If
            If inv_total_count = 0 And blnIsFinalElement Then
                WriteLog("No records to process")
                MotherShipPing()
            End If
        End If

        mainWin.setVisPrg(mainWin.invPrg, Visibility.Hidden)

    End Sub

    ''' <summary>
    ''' Inbound path: pulls invoices from the API, adds those marked as added to QuickBooks, then
    ''' reports their new IDs back. It returns at once unless dataElements shows a positive
    ''' inboundAdds for this element. A failed fetch shows the error and returns without touching
    ''' QuickBooks.
    ''' </summary>
    Public Sub inboundSync()

        If dataElements(elementName).inboundAdds <= 0 Then Exit Sub

        mainWin.setVisPrg(mainWin.invPrg, Visibility.Visible)
        Dim procStatusText As String = "Fetching Invoices..."
        WriteLog(procStatusText)
        mainWin.setMDIconAttr(mainWin.invProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Download, Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.invProcStatusText, Visibility.Visible, procStatusText, Brushes.Black)
        ' A GET request with the sync key as the Authorization header and a 10-second timeout; the
        ' whole body is read into memory before parsing.
        Dim request As WebRequest = WebRequest.Create(syncAPIEndpoint & "qbInvoices")

        With request
            .Headers.Add("Authorization: " & sync_key)
            .Method = "Get"
            .Timeout = 10000 '10 second timeout
        End With
        Dim responseData As String

        Try
            Using response As WebResponse = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
                responseData = reader.ReadToEnd()
            End Using
            request = Nothing
        Catch ex As Exception
            mainWin.setMDIconAttr(mainWin.invProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Download, Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.invProcStatusText, Visibility.Visible, ex.Message, Brushes.Red)
            mainWin.setVisPrg(mainWin.invPrg, Visibility.Hidden)
            request = Nothing
            WriteLog("Error retrieving invoices: " & ex.Message)
            Exit Sub
        End Try

        mainWin.setMDIconAttr(mainWin.invProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Upload, Brushes.DarkGreen, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.invProcStatusText, Visibility.Visible, "Updating QuickBooks...", Brushes.Black)

        ' The body is parsed as a JSON array of Invoice, and each entry's add_agg is handed to
        ' invoiceAdd as a qbXML request.
        Dim invoices As IEnumerable(Of Invoice) = JsonConvert.DeserializeObject(Of IEnumerable(Of Invoice))(responseData)

        For Each i As Invoice In invoices
            ' Only entries flagged as added are sent. A failed add is logged inside invoiceAdd,
            ' and the loop moves on to the next invoice.
            If i.added Then
                invoiceAdd(i.invoice_id, i.refnum, i.add_agg)
            End If
        Next

        mainWin.setMDIconAttr(mainWin.invProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Upload, Brushes.DarkGreen, Visibility.Hidden)
        mainWin.setTextBlockAttr(mainWin.invProcStatusText, Visibility.Hidden, "", Brushes.Black)

        ' Feedback is posted when at least one add succeeded here or when entries remain from an
        ' earlier failed post.
        If invUpdateItems.Count > 0 Then
            portalFeedback()
        End If

        mainWin.setVisPrg(mainWin.invPrg, Visibility.Hidden)

    End Sub

    ''' <summary>
    ''' Sends addXML to QuickBooks as a complete qbXML request. On success it queues an UpdateItem
    ''' that pairs the API's invoice_id with the TxnID and EditSequence QuickBooks assigned. refnum
    ''' appears only in log messages. On any error nothing is queued, so that invoice gets no
    ''' feedback.
    ''' </summary>
    Private Sub invoiceAdd(ByVal invoice_id As String, ByVal refnum As String, ByVal addXML As String)
        Dim requestMsgSet As IMsgSetRequest = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        Dim response As IMsgSetResponse

        Try
            response = SessionManager.DoRequestsFromXMLString(addXML)

            If (response.ResponseList.GetAt(0).StatusCode <> 0 And response.ResponseList.GetAt(0).StatusSeverity = "Error") Or response.ResponseList.GetAt(0).StatusCode = 500 Then
                WriteLog("Error adding invoice " & refnum & ": " & response.ResponseList.GetAt(0).StatusMessage)
                Exit Sub
            End If

        Catch ex As Exception
            WriteLog("Error adding invoice " & refnum & ": " & ex.Message)
            Exit Sub
        End Try

        Dim aResponseList As IResponseList = response.ResponseList
        Dim aResponse As IResponse = response.ResponseList.GetAt(0)
        ' The first request in addXML must be an invoice add, because the Detail of the first
        ' response is read as an IInvoiceRet.
        Dim resp As IInvoiceRet = aResponse.Detail

        'on successful add, get the transaction id and edit sequence for the portal update
        Dim updateItem As New UpdateItem

        ' tempID holds the API's invoice_id next to the QuickBooks TxnID, which links the two
        ' records in the feedback post.
        updateItem.updateType = "add"
        updateItem.tempID = invoice_id
        updateItem.id = resp.TxnID.GetValue()
        updateItem.editSequence = resp.EditSequence.GetValue()

        invUpdateItems.Add(updateItem)

    End Sub

    Private Sub invoiceUpdate(ByVal invoice_id As String, ByVal refnum As String, ByVal invXML As String)

    End Sub

    ''' <summary>
    ''' Posts every queued UpdateItem as one JSON array to updateFeedback with dataType=inv. Only a
    ''' 204 No Content reply counts as success; the list is then cleared and MotherShipPing is
    ''' called. Any other status or any exception leaves the list intact for the next attempt.
    ''' </summary>
    Private Sub portalFeedback()

        mainWin.setMDIconAttr(mainWin.invProcIcon, MaterialDesignThemes.Wpf.PackIconKind.FileUploadOutline, Brushes.Blue, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.invProcStatusText, Visibility.Visible, "Updating Record IDs...", Brushes.Black)

        Dim requestJson As String = JsonConvert.SerializeObject(invUpdateItems)
        ' ContentLength must be the UTF-8 byte count rather than the string length, because
        ' non-ASCII characters take more than one byte.
        Dim requestBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(requestJson)

        Dim request As WebRequest = WebRequest.Create(syncAPIEndpoint & "updateFeedback" & "?dataType=inv")

        Dim responseCode As Net.HttpStatusCode

        With request
            .Headers.Add("Authorization: " & sync_key)
            .Method = "POST"
            .ContentType = "application/json"
            .ContentLength = requestBytes.Length
            .Timeout = 10000 '10 second timeout
        End With

        Try
            Using stream = request.GetRequestStream()
                stream.Write(requestBytes, 0, requestBytes.Length)
                stream.Close()
            End Using

            Dim serverResponse As HttpWebResponse
            Try
                serverResponse = DirectCast(request.GetResponse(), HttpWebResponse)
                responseCode = serverResponse.StatusCode
            Catch ex As WebException
                ' Error statuses arrive as a WebException whose Response still carries the status
                ' code. When there is no response at all, serverResponse is Nothing and the
                ' exception on the next line falls to the outer Catch.
                serverResponse = DirectCast(ex.Response, HttpWebResponse)
                responseCode = serverResponse.StatusCode
            End Try

            serverResponse.Close()
            request = Nothing

            ' Any status other than 204, including other 2xx codes, is treated as a failure.
            If responseCode <> Net.HttpStatusCode.NoContent Then
                'error
                mainWin.setMDIconAttr(mainWin.invProcIcon, MaterialDesignThemes.Wpf.PackIconKind.FileUploadOutline, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.invProcStatusText, Visibility.Visible, responseCode.ToString, Brushes.Red)
                WriteLog("updateFeedback Error: " & responseCode.ToString)
                Exit Sub
            End If
        Catch ex As Exception
            mainWin.setMDIconAttr(mainWin.invProcIcon, MaterialDesignThemes.Wpf.PackIconKind.FileUploadOutline, Brushes.Blue, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.invProcStatusText, Visibility.Visible, ex.Message, Brushes.Red)
            WriteLog("updateFeedback Error: " & ex.Message)
            request = Nothing
            Exit Sub
        End Try

        ' The list is cleared only after a confirmed 204, so a failed post keeps the items to be
        ' sent again.
        WriteLog("Invoice updateFeedback success: " & invUpdateItems.Count & " records.")
        invUpdateItems.Clear()
        MotherShipPing()

        mainWin.setMDIconAttr(mainWin.invProcIcon, MaterialDesignThemes.Wpf.PackIconKind.FileUploadOutline, Brushes.Blue, Visibility.Hidden)
        mainWin.setTextBlockAttr(mainWin.invProcStatusText, Visibility.Hidden, "", Brushes.Black)

    End Sub

End Module
End Namespace
