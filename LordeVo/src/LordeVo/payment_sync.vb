' Moves receive-payment transactions in both directions between the QB company file, reached
' through the QBFC session in SessionManager, and the sync API at syncAPIEndpoint, while keeping
' the payment card on mainWin updated. sync_payments is the outbound path: it picks a start time
' from last_sync and data_months, queries deleted payments and then modified payments page by page
' with a QBFC iterator, converts each response to JSON and posts each page to qbPayments under the
' current syncJob. inboundSync is the inbound path: it fetches pending payments from qbPayments
' and hands each added one to paymentAdd, which may first create a fee charge and splice it into
' the payment XML through addTransFeeToPaymentXML. Each payment created in QB adds an entry to the
' module-level payUpdateItems list, which portalFeedback posts to updateFeedback and clears only
' when the post succeeds.
Imports System.Windows
Imports System.Windows.Media

Namespace LordeVo
Module payment_sync
    ''' <summary>
    ''' Key for this data type: it indexes dataElements for descriptions and inbound counts, and is
    ''' passed to getNewSync when a single sync opens its own job.
    ''' </summary>
    Dim elementName As String = "pay"
    ''' <summary>
    ''' Shared between paymentAdd, which appends one entry per payment created in QB, and
    ''' portalFeedback, which sends the whole list and clears it. A failed feedback post leaves the
    ''' entries in place, so the next inboundSync sends them again together with any new ones.
    ''' </summary>
    Dim payUpdateItems As New List(Of Galdetec.Data.Integrations.Accounting.QBD.Sync.UpdateItem)
    ''' <summary>
    ''' Outbound sync. The steps run in a fixed order: pick the start time, upload deleted payments,
    ''' upload the first page of modified payments, then loop over the remaining iterator pages.
    ''' Every failure path shows btnPaySetLastSync, hides the progress bar and exits without calling
    ''' setSyncTime, so the stored sync time is not advanced and the next run queries the same
    ''' window again. blnSecondarySync controls whether a new job is opened, and blnIsFinalElement
    ''' controls whether the job is started at the end.
    ''' </summary>
    Public Sub sync_payments(blnSecondarySync As Boolean, blnIsFinalElement As Boolean)
        Dim lastSyncMetaName As String = "last_sync_pay"

        mainWin.setVisPrg(mainWin.payPrg, Visibility.Visible)

        Dim updateMessage As String = "Payments: Getting changes from QB..."
        mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudSync, Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, updateMessage, Brushes.Gray)
        WriteLog(updateMessage, False)

        Dim last_sync_time As DateTime
        Dim blnFlatLastSyncTime As Boolean = False
        ' Oldest point any query may reach. For example, with data_months = 6 it is six months
        ' before Now, and a stored time older than that is raised to this value below.
        Dim flatSyncTime As DateTime = DateAdd(DateInterval.Month, -data_months, Now)

        Dim curSyncTime As DateTime = flatSyncTime
        ' With a stored time, the start is moved 10 seconds earlier, so records modified right at
        ' the previous cut-off are fetched again. On a first run, the key is seeded in last_sync
        ' with the window start.
        If last_sync.ContainsKey(lastSyncMetaName) Then
            last_sync_time = last_sync(lastSyncMetaName)
            last_sync_time = DateAdd(DateInterval.Second, -10, last_sync_time)
            If last_sync_time < flatSyncTime Then
                last_sync_time = flatSyncTime
            End If
        Else
            last_sync.Add(lastSyncMetaName, curSyncTime)
            last_sync_time = curSyncTime
        End If
        ' This is true on the first run and when the stored time fell before the data_months
        ' window and was clamped to it. Such a run then filters by transaction date instead of
        ' modified date.
        If last_sync_time = curSyncTime Then blnFlatLastSyncTime = True

        ' Taken before any query runs and sent with every upload as lastSync. It is stored locally
        ' only when the run uploads nothing.
        Dim thisSyncTime As Integer = UnixTime(Now)

        Dim requestMsgSet As QBFC14Lib.IMsgSetRequest
        Dim responseMsgSet As QBFC14Lib.IMsgSetResponse
        Dim response As QBFC14Lib.IResponse
        Dim responseXML As String
        Dim responseDoc As Xml.XmlDocument

        Dim recordCount As Integer = 0
        Dim deletedCount As Integer = 0
        Dim detailCount As Integer = 0
        Dim iteratorID As String = ""
        Dim iteratorRemainingCount As Integer = 0
        Dim blnContinue As Boolean = True
        Dim serialized_string As String = ""
        Dim data_size As Integer = 0
        Dim uploadMessage As String

        ' One specific account skips payment sync entirely. The sync time is still stored, so its
        ' card looks idle, and in a single sync the job is still started and pinged when this is
        ' the final element.
        If account_id = 42520597 Then
            WriteLog("NOTE: Payment sync is skipped on this account (Example Customer).", False)
            setSyncTime(lastSyncMetaName, thisSyncTime, Visibility.Hidden)
            mainWin.setQBPendingBadge(mainWin.badgePayMods, Visibility.Hidden, 0)
            mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, "", Brushes.Red)
            mainWin.setVisPrg(mainWin.payPrg, Visibility.Hidden)

            If singleSync = True Then
                If blnIsFinalElement = True Then startJobProcessing(syncJob.jobId)
                If blnIsFinalElement = True Then MotherShipPing()
                mainWin.setVisPrg(mainWin.payPrg, Visibility.Hidden)
                newSyncStarted = False
            Else
                mainWin.setVisPrg(mainWin.payPrg, Visibility.Hidden)
                newSyncStarted = False
            End If
            Exit Sub
        End If

        ' Only a standalone primary sync opens a new job here. Otherwise the syncJob already set
        ' by the caller is reused, and its jobId goes into every upload URL below.
        If singleSync = True And blnSecondarySync = False Then
            syncJob = getNewSync(elementName)
        End If

        newSyncStarted = False

        ' One request set is reused for both the deleted-transaction query and the payment query.
        ' OnError roeContinue lets QBFC keep processing later requests in a set after one fails,
        ' although each set here holds a single request.
        requestMsgSet = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        requestMsgSet.Attributes.OnError = QBFC14Lib.ENRqOnError.roeContinue
        Dim pmtsQuery As QBFC14Lib.IReceivePaymentQuery
        'first, get deleted transactions if this is an incremental sync
        If Math.Abs(DateDiff(DateInterval.Day, last_sync_time, curSyncTime, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) > 1 Then
            With requestMsgSet.AppendTxnDeletedQueryRq
                .TxnDelTypeList.Add(QBFC14Lib.ENTxnDelType.tdtReceivePayment)
                .DeletedDateRangeFilter.FromDeletedDate.SetValue(last_sync_time, False)
            End With

            Try
                responseMsgSet = SessionManager.DoRequests(requestMsgSet)
                mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudSync, Brushes.Green, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, "", Brushes.Black)
                ' VB gives And higher precedence than Or, so this reads as (nonzero code with
                ' severity "Error") or code 500. A nonzero code with any other severity is treated
                ' as success and its Detail is read.
                If responseMsgSet.ResponseList.GetAt(0).StatusCode <> 0 And responseMsgSet.ResponseList.GetAt(0).StatusSeverity = "Error" Or responseMsgSet.ResponseList.GetAt(0).StatusCode = 500 Then
                    WriteLog("Error: " & responseMsgSet.ResponseList.GetAt(0).StatusMessage, False)
                    mainWin.setVisBtn(mainWin.btnPaySetLastSync, Visibility.Visible)
                    mainWin.setVisPrg(mainWin.payPrg, Visibility.Hidden)
                    If singleSync = True Then mainWin.enableSyncControls()
                    If singleSync = True And blnAutoSyncEnabled Then mainWin.resetAutoSync()
                    Exit Sub
                Else
                    responseXML = responseMsgSet.ToXMLString
                    response = responseMsgSet.ResponseList.GetAt(0)
                    ' Detail is Nothing when no deleted records come back. Reading Count then
                    ' throws, and the catch turns that into 0.
                    Dim qbxml_data As QBFC14Lib.ITxnDeletedRetList = response.Detail
                    Try
                        deletedCount = qbxml_data.Count
                    Catch ex As Exception
                        deletedCount = 0
                    End Try
                    ' recordCount is local to this run and decides the end state.
                    ' syncJobTotRecords is module state that keeps adding up across every element
                    ' synced into the same job.
                    recordCount = recordCount + deletedCount
                    syncJobTotRecords += deletedCount
                    If deletedCount > 0 Then
                        '*** Serialize the XML Response ***
                        responseDoc = New Xml.XmlDocument
                        responseDoc.LoadXml(responseXML)
                        ' The whole QBXML response, envelope included, is converted to compact
                        ' JSON. That string is the body that uploadData posts.
                        serialized_string = Newtonsoft.Json.JsonConvert.SerializeXmlNode(responseDoc, Newtonsoft.Json.Formatting.None)
                        ' Size in kilobytes, rounded by Math.Round, which rounds halves to even.
                        ' For example, 1536 bytes gives 1.5, which becomes 2, and 2560 bytes gives
                        ' 2.5, which also becomes 2.
                        data_size = Math.Round(System.Text.ASCIIEncoding.ASCII.GetByteCount(serialized_string) / 1024, 0)
                        'removed xml response logging because it happens every time, it's just a lot of data to take up space in the log file, and may expose sensitive info
                        WriteLog("Serialized " & deletedCount & " deleted records, " & data_size & " kilobytes.", False)
                    Else
                        'this section is just for logging that there were no deleted records
                        WriteLog("No deleted records found", False)
                    End If
                End If
            Catch ex As Exception
                WriteLog("Error: " & ex.Message, False)
                mainWin.setVisBtn(mainWin.btnPaySetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.payPrg, Visibility.Hidden)
                If singleSync = True Then mainWin.enableSyncControls()
                If singleSync = True And blnAutoSyncEnabled Then mainWin.resetAutoSync()
                Exit Sub
            End Try

            ' Deletes are posted before any modified records are queried, with isDeletes=true. If
            ' this post fails, the run ends before the modified query is sent.
            If deletedCount > 0 Then
                '*** Upload the deletes immediately ***
                uploadMessage = "Uploading deletes..."
                mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Green, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, uploadMessage, Brushes.Gray)
                Dim url As String = syncAPIEndpoint & "qbPayments?jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & data_size & "&lastSync=" & thisSyncTime & "&recordCount=" & deletedCount & "&isDeletes=true"

                Dim ret As Galdetec.Data.App.PostResult = uploadData(url, serialized_string, dataElements(elementName).descriptionPlural)
                If ret.success = False Then
                    mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
                    mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, ret.httpStatusResult, Brushes.Red)
                    WriteLog(ret.errors, False)
                    mainWin.setVisBtn(mainWin.btnPaySetLastSync, Visibility.Visible)
                    mainWin.setVisPrg(mainWin.payPrg, Visibility.Hidden)
                    If singleSync = True Then mainWin.enableSyncControls()
                    If singleSync = True And blnAutoSyncEnabled Then mainWin.resetAutoSync()
                    Exit Sub
                End If
            End If
        End If

        ' Removes the delete query so the set holds only the payment query appended next. The loop
        ' below relies on this, because it re-sends the same set with only the iterator fields
        ' changed.
        requestMsgSet.ClearRequests()
        'query for modified transactions
        pmtsQuery = requestMsgSet.AppendReceivePaymentQueryRq
        With pmtsQuery
            ' Incremental runs filter by modified date. Flat runs filter by transaction date from
            ' the window start, so they pick up everything dated inside the data_months window.
            If blnFlatLastSyncTime = False Then
                .ORTxnQuery.TxnFilter.ORDateRangeFilter.ModifiedDateRangeFilter.FromModifiedDate.SetValue(last_sync_time, False)
            Else
                .ORTxnQuery.TxnFilter.ORDateRangeFilter.TxnDateRangeFilter.ORTxnDateRangeFilter.TxnDateFilter.FromTxnDate.SetValue(last_sync_time)
            End If
            .IncludeLineItems.SetValue(True)
            ' maxQBRecCount is the page size. itStart opens a QBFC iterator, and the response
            ' returns iteratorID and iteratorRemainingCount for the pages that follow.
            .ORTxnQuery.TxnFilter.MaxReturned.SetValue(maxQBRecCount)
            .iterator.SetValue(QBFC14Lib.ENiterator.itStart)
        End With
        Try
            responseMsgSet = SessionManager.DoRequests(requestMsgSet)
            response = responseMsgSet.ResponseList.GetAt(0)
            With response
                If .StatusCode <> 0 And .StatusSeverity = "Error" Or .StatusCode = 500 Then
                    WriteLog("Error: " & .StatusMessage, False)
                    blnContinue = False


                    mainWin.setVisBtn(mainWin.btnPaySetLastSync, Visibility.Visible)
                    mainWin.setVisPrg(mainWin.payPrg, Visibility.Hidden)
                    If singleSync = True Then mainWin.enableSyncControls()
                    If singleSync = True And blnAutoSyncEnabled Then mainWin.resetAutoSync()
                    Exit Sub
                Else
                    iteratorID = .iteratorID
                    iteratorRemainingCount = .iteratorRemainingCount
                    ' No remaining records means this first page is the only one, so the While
                    ' loop below never runs.
                    If iteratorRemainingCount = 0 Then blnContinue = False
                End If
            End With
            responseXML = responseMsgSet.ToXMLString
            response = responseMsgSet.ResponseList.GetAt(0)
            Dim qbxml_data As QBFC14Lib.IReceivePaymentRetList = response.Detail
            ' The empty catch leaves detailCount at its initial 0 when Detail is Nothing.
            Try
                detailCount = qbxml_data.Count
            Catch ex As Exception
            End Try
            recordCount = recordCount + detailCount
            syncJobTotRecords += detailCount
            If blnContinue = True Then
                ' The bar shows this page against this page plus what remains. For example, a
                ' first page of 100 with 250 remaining shows 100 of 350.
                mainWin.setProgressBarAttr(mainWin.pbarPay, detailCount, detailCount + iteratorRemainingCount, Visibility.Visible, Brushes.Green)
            Else
                mainWin.setProgressBarAttr(mainWin.pbarPay, 0, 0, Visibility.Hidden, Brushes.Green)
            End If
            If detailCount > 0 Then
                '***Serialize the XML Response***
                responseDoc = New Xml.XmlDocument
                responseDoc.LoadXml(responseXML)
                serialized_string = Newtonsoft.Json.JsonConvert.SerializeXmlNode(responseDoc, Newtonsoft.Json.Formatting.None)
                data_size = Math.Round(System.Text.ASCIIEncoding.ASCII.GetByteCount(serialized_string) / 1024, 0)


                'removed xml response logging because it happens every time, it's just a lot of data to take up space in the log file, and may expose sensitive info
                WriteLog("Serialized " & detailCount & " " & dataElements(elementName).description & " records, " & data_size & " kilobytes.", False)
            Else
                WriteLog("No records found", False)
            End If
            mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudSync, Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, "", Brushes.Black)
        Catch ex As Exception
            WriteLog("Error: " & ex.Message, False)
            mainWin.setVisBtn(mainWin.btnPaySetLastSync, Visibility.Visible)
            mainWin.setVisPrg(mainWin.payPrg, Visibility.Hidden)
            If singleSync = True Then mainWin.enableSyncControls()
            If singleSync = True And blnAutoSyncEnabled Then mainWin.resetAutoSync()
            blnContinue = False
            Exit Sub

        End Try

        ' Each page is posted as soon as it is read, so a failure on a later page leaves earlier
        ' pages already uploaded to the job.
        If detailCount > 0 Then
            '***Upload the data***
            uploadMessage = "Uploading data..."
            mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Green, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, uploadMessage, Brushes.Gray)
            Dim url As String = syncAPIEndpoint & "qbPayments?jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & data_size & "&lastSync=" & thisSyncTime & "&recordCount=" & detailCount & "&isDeletes=false"

            Dim ret As Galdetec.Data.App.PostResult = uploadData(url, serialized_string, dataElements(elementName).descriptionPlural)
            If ret.success = False Then
                mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, ret.httpStatusResult, Brushes.Red)
                WriteLog(ret.errors, False)
                mainWin.setVisBtn(mainWin.btnPaySetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.payPrg, Visibility.Hidden)
                If singleSync = True Then mainWin.enableSyncControls()
                If singleSync = True And blnAutoSyncEnabled Then mainWin.resetAutoSync()
                Exit Sub
            End If
        End If

        '***Begin processing remaining pages of requested records if any***
        While blnContinue = True
            ' The same pmtsQuery object inside requestMsgSet is re-sent with its filters
            ' unchanged. Only the iterator switches to itContinue with the latest iteratorID.
            With pmtsQuery
                .iteratorID.SetValue(iteratorID)
                .iterator.SetValue(QBFC14Lib.ENiterator.itContinue)
            End With

            Try
                responseMsgSet = SessionManager.DoRequests(requestMsgSet)
                response = responseMsgSet.ResponseList.GetAt(0)
                With response
                    If .StatusCode <> 0 And .StatusSeverity = "Error" Or .StatusCode = 500 Then
                        WriteLog("Error: " & .StatusMessage, False)
                        blnContinue = False

                        mainWin.setVisBtn(mainWin.btnPaySetLastSync, Visibility.Visible)
                        mainWin.setVisPrg(mainWin.payPrg, Visibility.Hidden)
                        If singleSync = True Then mainWin.enableSyncControls()
                        If singleSync = True And blnAutoSyncEnabled Then mainWin.resetAutoSync()
                        Exit Sub
                    Else
                        iteratorID = .iteratorID
                        iteratorRemainingCount = .iteratorRemainingCount
                        If iteratorRemainingCount = 0 Then blnContinue = False
                    End If
                End With
                responseXML = responseMsgSet.ToXMLString
                response = responseMsgSet.ResponseList.GetAt(0)
                Dim qbxml_data As QBFC14Lib.IReceivePaymentRetList = response.Detail
                ' Reset so that, if Count throws on an empty page, the previous page's count is
                ' not reused for the totals or an upload.
                detailCount = 0
                Try
                    detailCount = qbxml_data.Count
                Catch ex As Exception
                End Try

                recordCount = recordCount + detailCount
                syncJobTotRecords += detailCount
                If blnContinue = True Then
                    ' The bar is rebuilt for each page. For example, a page of 100 with 150 still
                    ' remaining shows 100 of 250.
                    mainWin.setProgressBarAttr(mainWin.pbarPay, detailCount, detailCount + iteratorRemainingCount, Visibility.Visible, Brushes.Green)
                Else
                    mainWin.setProgressBarAttr(mainWin.pbarPay, 0, 0, Visibility.Hidden, Brushes.Green)
                End If

                If detailCount > 0 Then
                    '*** Serialize the XML Response ***
                    responseDoc = New Xml.XmlDocument
                    responseDoc.LoadXml(responseXML)
                    serialized_string = Newtonsoft.Json.JsonConvert.SerializeXmlNode(responseDoc, Newtonsoft.Json.Formatting.None)
                    data_size = Math.Round(System.Text.ASCIIEncoding.ASCII.GetByteCount(serialized_string) / 1024, 0)
                    'removed xml response logging because it happens every time, it's just a lot of data to take up space in the log file, and may expose sensitive info
                    WriteLog("Serialized " & detailCount & " " & dataElements(elementName).description & " records, " & data_size & " kilobytes.", False)
                Else
                    WriteLog("No records found", False)
                End If
                mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudSync, Brushes.Green, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, "", Brushes.Black)
            Catch ex As Exception
                WriteLog("Error: " & ex.Message, False)
                mainWin.setVisBtn(mainWin.btnPaySetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.payPrg, Visibility.Hidden)
                If singleSync = True Then mainWin.enableSyncControls()
                If singleSync = True And blnAutoSyncEnabled Then mainWin.resetAutoSync()
                blnContinue = False
                Exit Sub
            End Try

            If detailCount > 0 Then
                'Upload the data
                uploadMessage = "Uploading data..."
                mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Green, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, uploadMessage, Brushes.Gray)
                Dim url As String = syncAPIEndpoint & "qbPayments?jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & data_size & "&lastSync=" & thisSyncTime & "&recordCount=" & detailCount & "&isDeletes=false"

                ' Unlike the other two uploads, the label passed here has the page count prepended
                ' to the plural description.
                Dim ret As Galdetec.Data.App.PostResult = uploadData(url, serialized_string, detailCount & dataElements(elementName).descriptionPlural)
                If ret.success = False Then
                    mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
                    mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, ret.httpStatusResult, Brushes.Red)
                    WriteLog(ret.errors, False)
                    mainWin.setVisBtn(mainWin.btnPaySetLastSync, Visibility.Visible)
                    mainWin.setVisPrg(mainWin.payPrg, Visibility.Hidden)
                    If singleSync = True Then mainWin.enableSyncControls()
                    If singleSync = True And blnAutoSyncEnabled Then mainWin.resetAutoSync()
                    Exit Sub
                End If
            End If

        End While
        pmtsQuery = Nothing


        ' When anything was uploaded, the local sync time is left unchanged and the card shows a
        ' pending job. Only a run with nothing to send stores thisSyncTime here.
        If recordCount > 0 Then
            ' Any uploaded record, deleted or modified, leaves the card in a pending state showing
            ' the total count, and the local sync time stays unchanged.
            mainWin.setCardBackground(mainWin.cardPay, True)
            mainWin.setQBPendingBadge(mainWin.badgePayMods, Visibility.Visible, recordCount)
            mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.ArrowUpBold, Brushes.DarkGreen, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)
        Else
            setSyncTime(lastSyncMetaName, thisSyncTime, Visibility.Hidden)
            mainWin.setQBPendingBadge(mainWin.badgePayMods, Visibility.Hidden, detailCount)
            mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, "", Brushes.Red)
            mainWin.setVisPrg(mainWin.payPrg, Visibility.Hidden)
        End If

        ' In a single sync, only the final element starts processing the job. The ping is sent
        ' only when nothing was recorded, and recordCount counts only this element.
        If singleSync = True Then
            'start the job processing here
            If blnIsFinalElement = True Then startJobProcessing(syncJob.jobId)
            If recordCount = 0 And blnIsFinalElement = True Then
                WriteLog("No records to process", False)
                MotherShipPing()
            End If
        End If




        mainWin.setVisPrg(mainWin.payPrg, Visibility.Hidden)
    End Sub
    ''' <summary>
    ''' Inbound path. It does nothing unless dataElements reports inbound adds for payments. It
    ''' downloads the pending payments as JSON, creates each added one in QB through paymentAdd, and
    ''' then reports the new QB IDs back through portalFeedback.
    ''' </summary>
    Public Sub inboundSync()
        If dataElements(elementName).inboundAdds <= 0 Then Exit Sub
        mainWin.setVisPrg(mainWin.payPrg, Visibility.Visible)
        Dim updateMessage As String = "Fetching Payments..."
        WriteLog(updateMessage, False)
        mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.AliensOutline, Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, updateMessage, Brushes.Black)

        Dim payments_request As System.Net.WebRequest
        ' A GET with the sync key as the Authorization header and a 10-second timeout. Any failure
        ' here, including a timeout, shows the message on the card and ends the method before QB
        ' is touched.
        payments_request = System.Net.WebRequest.Create(syncAPIEndpoint & "qbPayments")
        With payments_request
            .Headers.Add("Authorization: " & sync_key)
            .Method = "Get"
            .Timeout = 10000
        End With
        Dim responseData As String
        Try
            Using payments_response As System.Net.WebResponse = payments_request.GetResponse, sr_payments As New System.IO.StreamReader(payments_response.GetResponseStream)
                responseData = sr_payments.ReadToEnd
            End Using
            payments_request = Nothing
        Catch ex As Exception
            mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.AliensOutline, Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, ex.Message, Brushes.Red)
            mainWin.setVisPrg(mainWin.payPrg, Visibility.Hidden)
            payments_request = Nothing
            WriteLog("Error retrieving payments: " & ex.Message, False)
            Exit Sub
        End Try
        mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudDownload, Brushes.DarkGreen, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, "Updating QuickBooks...", Brushes.Black)

        Dim payments As IEnumerable(Of Galdetec.Data.Integrations.Accounting.QBD.Payments.Payment)
        ' The body is expected to be a JSON array of Payment objects. Entries whose added flag is
        ' not True are skipped.
        payments = Newtonsoft.Json.JsonConvert.DeserializeObject(Of IEnumerable(Of Galdetec.Data.Integrations.Accounting.QBD.Payments.Payment))(responseData)
        For Each pmt As Galdetec.Data.Integrations.Accounting.QBD.Payments.Payment In payments
            If pmt.added = True Then
                paymentAdd(pmt)
            End If
        Next


        mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudDownload, Brushes.DarkGreen, Visibility.Hidden)
        mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Hidden, "", Brushes.Black)
        ' Feedback is posted only when at least one payment was created, either in this run or
        ' left over from an earlier failed feedback post.
        If payUpdateItems.Count > 0 Then portalFeedback()
        mainWin.setVisPrg(mainWin.payPrg, Visibility.Hidden)
    End Sub
    ''' <summary>
    ''' Creates one payment in QB from the prepared QBXML in payment.add_agg. When a transaction fee
    ''' is set, a charge for the fee is created first, and the payment XML is extended so the
    ''' payment also covers that charge. If the charge fails, only the error is logged and the
    ''' payment is still added unchanged. The payment is recorded in payUpdateItems only after QB
    ''' accepts it.
    ''' </summary>
    Private Sub paymentAdd(ByRef payment As Galdetec.Data.Integrations.Accounting.QBD.Payments.Payment)
        ' This local copy is what addTransFeeToPaymentXML rewrites. Because .NET strings are
        ' immutable, payment.add_agg itself is left unchanged.
        Dim temp_payment_add As String = payment.add_agg


        Dim requestMsgSet As QBFC14Lib.IMsgSetRequest
        Dim responseMsgSet As QBFC14Lib.IMsgSetResponse
        Dim response As QBFC14Lib.IResponse
        requestMsgSet = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)

        'add a charge for transFee so QB is balanced on deposit
        Dim qb_item_id As String = ""
        Dim new_charge As QBFC14Lib.IChargeRet
        ' Both a positive fee and a non-empty item ListID are required. The charge bills the same
        ' customer for the fee amount, dated now.
        If payment.transFeeAmount > 0 And payment.transFeeQBAccount <> "" Then
            Dim charge_add As QBFC14Lib.IChargeAdd = requestMsgSet.AppendChargeAddRq
            With charge_add
                .CustomerRef.ListID.SetValue(payment.customer_id)
                .Amount.SetValue(payment.transFeeAmount)
                .BilledDate.SetValue(Now)
                .DueDate.SetValue(Now)
                .ItemRef.ListID.SetValue(payment.transFeeQBAccount)
            End With
            Try
                responseMsgSet = SessionManager.DoRequests(requestMsgSet)
                If responseMsgSet.ResponseList.GetAt(0).StatusCode <> 0 And responseMsgSet.ResponseList.GetAt(0).StatusSeverity = "Error" Or responseMsgSet.ResponseList.GetAt(0).StatusCode = 500 Then
                    WriteLog("Error adding transFee charge: " & responseMsgSet.ResponseList.GetAt(0).StatusMessage, False)
                    'don't exit sub, continue with the payment just no charge line item
                Else
                    response = responseMsgSet.ResponseList.GetAt(0)
                    new_charge = response.Detail
                    qb_item_id = new_charge.TxnID.GetValue
                    ' Runs only when the charge was created, so the payment XML refers only to a
                    ' charge TxnID that exists.
                    addTransFeeToPaymentXML(temp_payment_add, qb_item_id, payment.transFeeAmount)
                End If
            Catch ex As Exception
                WriteLog("Error adding transFee charge: " & ex.Message, False)
            End Try
        End If


        'making the request here after transFee charge line item (if there is one) added to the string


        Try
            requestMsgSet.ClearRequests()
            ' The payment is sent as the raw QBXML string rather than through the QBFC request
            ' set, and it uses the same error test as the sync queries.
            responseMsgSet = SessionManager.DoRequestsFromXMLString(temp_payment_add)
            If responseMsgSet.ResponseList.GetAt(0).StatusCode <> 0 And responseMsgSet.ResponseList.GetAt(0).StatusSeverity = "Error" Or responseMsgSet.ResponseList.GetAt(0).StatusCode = 500 Then
                WriteLog("Error adding payment " & payment.refnum & ": " & responseMsgSet.ResponseList.GetAt(0).StatusMessage, False)
                Exit Sub
            End If
        Catch ex As Exception
            WriteLog("Error adding payment " & payment.refnum & ": " & ex.Message, False)
            Exit Sub
        End Try
        response = responseMsgSet.ResponseList.GetAt(0)
        Dim new_pmt As QBFC14Lib.IReceivePaymentRet = response.Detail
        ' Maps the API's temporary id to the new QB TxnID and EditSequence. portalFeedback posts
        ' these mappings back so the other side can store the QB identifiers.
        Dim updateItem As New Galdetec.Data.Integrations.Accounting.QBD.Sync.UpdateItem
        With updateItem
            .updateType = "add"
            .tempID = payment.id
            .id = new_pmt.TxnID.GetValue
            .editSequence = new_pmt.EditSequence.GetValue
        End With
        payUpdateItems.Add(updateItem)
    End Sub
    ''' <summary>
    ''' Rewrites the payment add XML in place through ByRef. It raises TotalAmount by the fee and
    ''' appends an AppliedToTxnAdd for the fee charge, so the payment covers that charge. add_agg
    ''' must contain a TotalAmount at the path below.
    ''' </summary>
    Private Sub addTransFeeToPaymentXML(ByRef add_agg As String, transFeeChargeID As String, transFee As Double)
        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.LoadXml(add_agg)
        Dim elem As Xml.XmlNode = xmlDoc.SelectSingleNode("QBXML/QBXMLMsgsRq/ReceivePaymentAddRq/ReceivePaymentAdd/TotalAmount")
        ' InnerText is converted to Double by an implicit conversion.
        Dim pmtAmount As Double = elem.InnerText
        ' FormatNumber keeps 2 decimals but adds group separators, which Replace removes. For
        ' example, 1234.5 plus a fee of 2.75 becomes "1,237.25" and then "1237.25".
        elem.InnerText = Replace(FormatNumber(pmtAmount + transFee, 2), ",", "")
        elem = xmlDoc.SelectSingleNode("QBXML/QBXMLMsgsRq/ReceivePaymentAddRq/ReceivePaymentAdd")
        Dim tempNode As Xml.XmlElement = xmlDoc.CreateElement("AppliedToTxnAdd")
        Dim tempNode2 As Xml.XmlElement = xmlDoc.CreateElement("TxnID")
        Dim tempNode3 As Xml.XmlElement = xmlDoc.CreateElement("PaymentAmount")
        tempNode2.InnerText = transFeeChargeID
        tempNode3.InnerText = Replace(FormatNumber(transFee, 2), ",", "")
        tempNode.AppendChild(tempNode2)
        tempNode.AppendChild(tempNode3)
        ' The new AppliedToTxnAdd becomes the last child of ReceivePaymentAdd, after any elements
        ' already in the XML.
        elem.AppendChild(tempNode)
        add_agg = xmlDoc.OuterXml
        xmlDoc = Nothing
    End Sub

    Private Sub paymentUpdate(payment_id As String, refnum As String, payXML As String)
    End Sub

    ''' <summary>
    ''' Posts every pending entry of payUpdateItems as JSON to updateFeedback for the pay data type.
    ''' Only a 204 No Content reply counts as success, and only then is the list cleared and
    ''' MotherShipPing called. On any other status or exception, the list is kept for the next
    ''' attempt.
    ''' </summary>
    Private Sub portalFeedback()
        mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Blue, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, "Updating Record IDs...", Brushes.Black)

        Dim serializedUpdateSet As String = Newtonsoft.Json.JsonConvert.SerializeObject(payUpdateItems)
        ' ContentLength is set from the UTF-8 byte count rather than the string length, so
        ' multi-byte characters in the JSON are counted correctly.
        Dim byData() As Byte = System.Text.UTF8Encoding.UTF8.GetBytes(serializedUpdateSet)
        Dim webRequest As System.Net.WebRequest = System.Net.WebRequest.Create(syncAPIEndpoint & "updateFeedback?dataType=pay")
        With webRequest
            .Headers.Add("Authorization: " & sync_key)
            .Method = "POST"
            .ContentType = "application/json"
            .ContentLength = byData.Length
            .Timeout = 10000
        End With
        Try
            Using poststream As IO.Stream = webRequest.GetRequestStream
                poststream.Write(byData, 0, byData.Length)
                poststream.Close()
            End Using

            Dim responseStatusCode As System.Net.HttpStatusCode
            Dim httpRes As System.Net.HttpWebResponse
            Try
                httpRes = CType(webRequest.GetResponse(), System.Net.HttpWebResponse)
                responseStatusCode = httpRes.StatusCode
            Catch ex As System.Net.WebException
                ' A non-success HTTP status arrives as a WebException, and its Response still
                ' carries the status code. When the exception has no response at all, reading
                ' StatusCode throws and the outer Catch reports the error.
                httpRes = CType(ex.Response, System.Net.HttpWebResponse)
                responseStatusCode = httpRes.StatusCode
            End Try
            httpRes.Close()
            webRequest = Nothing
            ' Any status other than 204, including 200, is logged as an error and leaves
            ' payUpdateItems uncleared.
            If responseStatusCode <> System.Net.HttpStatusCode.NoContent Then
                mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, responseStatusCode.ToString, Brushes.Red)
                WriteLog("updateFeedback Error: " & responseStatusCode.ToString, False)
                Exit Sub
            End If
        Catch ex As Exception
            mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Visible, ex.Message, Brushes.Red)
            WriteLog("updateFeedback Error: " & ex.Message, False)
            webRequest = Nothing
            Exit Sub
        End Try
        WriteLog("Payment updateFeedback success: " & payUpdateItems.Count & " records.", False)
        ' Clearing happens only after a confirmed 204, so the same IDs are never dropped before
        ' the server has received them.
        payUpdateItems.Clear()
        MotherShipPing()

        'return icon
        mainWin.setMDIconAttr(mainWin.payProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
        mainWin.setTextBlockAttr(mainWin.payProcStatusText, Visibility.Hidden, "", Brushes.Black)
    End Sub

End Module
End Namespace
