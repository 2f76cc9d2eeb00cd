' Pulls changed and deleted sales receipts from QuickBooks through QBFC, serializes the raw
' response to JSON and posts it to the sync API, updating the receipt card of the main window
' along the way. The start time is read from the shared last_sync dictionary under key
' last_sync_sal. It is pushed back 10 seconds and kept within data_months of now. When records
' were found, they are uploaded under a sync job, which a single sync opens itself. When none were
' found, the new sync time is saved directly. A QuickBooks error status or an exception stops the
' run early, shows the set-last-sync button and, in a single sync, re-enables the controls.
Imports Galdetec.Data.App
Imports QBFC14Lib
Imports System.Text
Imports Newtonsoft.Json
Imports System.Xml
Imports System.Windows
Imports System.Windows.Media

Namespace LordeVo
Module sales_receipt_sync
    Sub sync_sales_receipts()

        Dim LST_STR = "last_sync_sal"
        mainWin.setVisPrg(mainWin.salPrg, Visibility.Visible)

        Dim s = "Sales Receipts: Getting changes from QB..."
        mainWin.setMDIconAttr(mainWin.salProcIcon, MaterialDesignThemes.Wpf.PackIconKind.DatabaseSync, Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.salProcStatusText, Visibility.Visible, s, Brushes.Gray)
        WriteLog(s, False)

        Dim last_sync_ As Date
        Dim blnFirstSync As Boolean = False
        ' Earliest date ever requested, for example three months ago when data_months is 3. It
        ' doubles as the first-run start value.
        Dim invMinDate As Date = DateAdd(DateInterval.Month, -data_months, Now())
        Dim newLastSync As Date = invMinDate

        If last_sync.ContainsKey(LST_STR) Then
            last_sync_ = last_sync(LST_STR)
            ' The 10-second overlap catches receipts modified right at the previous sync moment.
            ' Example with data_months 3: a time stored 1 month ago becomes 1 month ago minus 10 s
            ' and is not clamped. A time stored 5 months ago is raised to the window start and
            ' triggers transaction-date mode.
            last_sync_ = DateAdd(DateInterval.Second, -10, last_sync_)
            If last_sync_ < invMinDate Then
                last_sync_ = invMinDate
            End If
        Else
            ' The first receipt sync stores the window start, so the key exists on later runs.
            last_sync.Add(LST_STR, newLastSync)
            last_sync_ = newLastSync
        End If

        ' Set on the first run and when the stored time was clamped to the window start. Receipts
        ' are then picked by transaction date, not by modified date.
        If last_sync_ = newLastSync Then
            blnFirstSync = True
        End If

        ' Captured before the request, so edits made while QuickBooks is answering fall after the
        ' saved time and are taken next run.
        Dim newSyncTime As Int32 = UnixTime(Now())

        Dim requestMsgSet As IMsgSetRequest = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        ' With roeContinue, a failing receipt query does not stop the deleted query. Both
        ' responses therefore exist for the checks at index 0 and 1.
        requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
        Dim SalesReceiptQ As ISalesReceiptQuery = requestMsgSet.AppendSalesReceiptQueryRq()
        Dim TxnDeletedQ As ITxnDeletedQuery = requestMsgSet.AppendTxnDeletedQueryRq()
        Dim qbReqXML As String
        Dim responseMsgSet As IMsgSetResponse
        Dim response As IResponse
        Dim respResultXML As String
        Dim iTotRecords, iRecordCount, iDelCount As Integer
        Dim strJson As String
        Dim dataSize As Integer

        With SalesReceiptQ
            If Not blnFirstSync Then
                'get records changed since last sync
                .ORTxnQuery.TxnFilter.ORDateRangeFilter.ModifiedDateRangeFilter.FromModifiedDate.SetValue(last_sync_, False)
            Else
                ' First-sync mode takes receipts dated from the window start, however long ago
                ' they were edited.
                .ORTxnQuery.TxnFilter.ORDateRangeFilter.TxnDateRangeFilter.ORTxnDateRangeFilter.TxnDateFilter.FromTxnDate.SetValue(last_sync_)
            End If
            .IncludeLineItems.SetValue(True)
        End With

        With TxnDeletedQ
            .TxnDelTypeList.Add(ENTxnDelType.tdtSalesReceipt)
            ' Deleted receipts are filtered from the same start time as the receipt query.
            .DeletedDateRangeFilter.FromDeletedDate.SetValue(last_sync_, False)
        End With

        ' requestMsgSet still holds both queries, so clearing these locals does not remove them.
        SalesReceiptQ = Nothing
        TxnDeletedQ = Nothing

        qbReqXML = requestMsgSet.ToXMLString()

        iTotRecords = 0
        iRecordCount = 0
        iDelCount = 0
        strJson = ""
        dataSize = 0

        Try
            responseMsgSet = SessionManager.DoRequests(requestMsgSet)

            ' And is evaluated before Or. The receipt and deleted responses are both checked, and
            ' Info or Warn severities go through.
            If responseMsgSet.ResponseList.GetAt(0).StatusCode <> 0 And responseMsgSet.ResponseList.GetAt(0).StatusSeverity = "Error" Or
            responseMsgSet.ResponseList.GetAt(0).StatusCode = 500 Or
            responseMsgSet.ResponseList.GetAt(1).StatusCode <> 0 And responseMsgSet.ResponseList.GetAt(1).StatusSeverity = "Error" Or
            responseMsgSet.ResponseList.GetAt(1).StatusCode = 500 Then
                WriteLog("Error: " & responseMsgSet.ResponseList.GetAt(0).StatusMessage, False)
                mainWin.setVisBtn(mainWin.btnSalSetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.salPrg, Visibility.Hidden)

                If singleSync Then
                    mainWin.enableSyncControls()
                End If

                If singleSync And blnAutoSyncEnabled Then
                    mainWin.resetAutoSync()
                End If

                Return
            End If

            respResultXML = responseMsgSet.ToXMLString()
            response = responseMsgSet.ResponseList.GetAt(0)
            Dim salesReceiptRetList As ISalesReceiptRetList = response.Detail

            Try
                ' Detail can be Nothing when nothing matches. Count then throws, the empty catch
                ' swallows it and the count stays 0. The deleted list is read the same way.
                iRecordCount = salesReceiptRetList.Count
            Catch ex As Exception

            End Try


            response = responseMsgSet.ResponseList.GetAt(1)
            Dim delsRetList As ITxnDeletedRetList = response.Detail

            Try
                iDelCount = delsRetList.Count
            Catch ex As Exception

            End Try

            iTotRecords = iRecordCount + iDelCount

            If iTotRecords > 0 Then
                Dim doc As XmlDocument = New XmlDocument()
                doc.LoadXml(respResultXML)
                ' Both responses go into one compact JSON string, so a run with only deletions
                ' still has data to post.
                strJson = JsonConvert.SerializeXmlNode(doc, Newtonsoft.Json.Formatting.None)

                If iRecordCount > 0 Then
                    ' Rounded half-to-even: 1,536 bytes is 1.5 and becomes 2, and 2,560 bytes is
                    ' 2.5 and becomes 2. The value stays 0 when only deletions came back.
                    dataSize = Math.Round(Encoding.ASCII.GetByteCount(strJson) / 1024, 0)
                    WriteLog("Serialized " & iRecordCount & " sales receipt records, " & dataSize & " kilobytes.", False)
                Else
                    WriteLog("Serialized " & iDelCount & " deleted records.", False)
                End If

            Else
                WriteLog("No records found", False)
            End If

            mainWin.setMDIconAttr(mainWin.salProcIcon, MaterialDesignThemes.Wpf.PackIconKind.DatabaseSync, Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.salProcStatusText, Visibility.Visible, "", Brushes.Black)
        Catch ex As Exception
            WriteLog("Error: " & ex.Message, False)
            mainWin.setVisBtn(mainWin.btnSalSetLastSync, Visibility.Visible)
            mainWin.setVisPrg(mainWin.salPrg, Visibility.Hidden)

            If singleSync Then
                mainWin.enableSyncControls()
            End If

            If singleSync And blnAutoSyncEnabled Then
                mainWin.resetAutoSync()
            End If

            Return
        End Try

        If iTotRecords > 0 Then
            Dim iconTip As String
            Dim iconVis As Visibility
            If iRecordCount > 0 Then
                iconTip = "Uploading data..."
                iconVis = Visibility.Visible
            Else
                iconTip = "Processing deletes..."
                iconVis = Visibility.Hidden
            End If

            ' Accumulates into a total held outside this method, shared with the other syncs.
            syncJobTotRecords += iTotRecords
            ' The badge is hidden when only deletions were found.
            mainWin.setQBPendingBadge(mainWin.badgeSalMods, iconVis, iRecordCount)

            If singleSync Then
                ' A job is opened here only for a single sync. Otherwise the current shared
                ' syncJob is used.
                syncJob = getNewSync("sal")
            End If

            newSyncStarted = False

            mainWin.setMDIconAttr(mainWin.salProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Upload, Brushes.Green, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.salProcStatusText, Visibility.Visible, iconTip, Brushes.Gray)


            ' The server receives newSyncTime as lastSync. This method does not save it on this
            ' path.
            Dim App_Endpoint = syncAPIEndpoint & "qbSalesReceipts?" & "jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & dataSize & "&lastSync=" & newSyncTime & "&recordCount=" & iRecordCount & "&delCount=" & iDelCount

            Dim result As PostResult
            result = uploadData(App_Endpoint, strJson, "Sales Receipts")

            If Not result.success Then
                mainWin.setMDIconAttr(mainWin.salProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Upload, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.salProcStatusText, Visibility.Visible, result.httpStatusResult, Brushes.Red)
                WriteLog(result.errors, False)
            Else
                If singleSync Then
                    startJobProcessing(syncJob.jobId)
                End If
                mainWin.setCardBackground(mainWin.cardSal, True)
                mainWin.setQBPendingBadge(mainWin.badgeSalMods, Visibility.Visible, iRecordCount)
                mainWin.setMDIconAttr(mainWin.salProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Cogs, Brushes.DarkGreen, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.salProcStatusText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)
            End If

        Else
            newSyncStarted = False
            ' No records, so the pre-query time is stored now.
            setSyncTime(LST_STR, newSyncTime, Visibility.Hidden)

            If singleSync Then
                mainWin.setVisBtn(mainWin.btnCancelSyncJob, Visibility.Hidden)
                mainWin.enableSyncControls()
                ' Resets auto sync only when it is enabled and its timer is stopped.
                If blnAutoSyncEnabled And (Not mainWin.autoSyncTimer.IsEnabled) Then
                    mainWin.resetAutoSync()
                End If
                mainWin.setTextBlockAttr(mainWin.txtNextSync, Visibility.Hidden, "Sync In Progress", Brushes.Red)
            Else
                mainWin.setQBPendingBadge(mainWin.badgeSalMods, Visibility.Hidden, iRecordCount)
                mainWin.setMDIconAttr(mainWin.salProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Upload, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.salProcStatusText, Visibility.Visible, "", Brushes.Red)
                mainWin.setVisPrg(mainWin.salPrg, Visibility.Hidden)
            End If
        End If
        ' Runs on every path that did not return early, hiding the progress bar again.
        mainWin.setVisPrg(mainWin.salPrg, Visibility.Hidden)
    End Sub

End Module
End Namespace
