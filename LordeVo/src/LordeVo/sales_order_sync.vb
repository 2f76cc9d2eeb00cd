' Pulls changed and deleted sales orders from QuickBooks through QBFC, turns the raw response into
' JSON and posts it to the sync API, updating the order card of the main window along the way. The
' start time comes from the shared last_sync dictionary under key last_sync_ord. It is backed off
' 10 seconds and clamped to data_months ago. When something changed, the JSON is uploaded under a
' sync job, and a single sync opens that job itself. When nothing changed, the new sync time is
' stored directly. A QuickBooks error status or an exception ends the run early, shows the
' set-last-sync button and, in a single sync, re-enables the controls.
Imports Galdetec.Data.App
Imports QBFC14Lib
Imports System.Text
Imports Newtonsoft.Json
Imports System.Xml
Imports System.Windows
Imports System.Windows.Media

Namespace LordeVo
Module sales_order_sync
    Sub sync_sales_orders()

        Dim LST_STR = "last_sync_ord"
        mainWin.setVisPrg(mainWin.ordPrg, Visibility.Visible)

        Dim s = "Sales Orders: Getting changes from QB..."
        mainWin.setMDIconAttr(mainWin.ordProcIcon, MaterialDesignThemes.Wpf.PackIconKind.DatabaseSync, Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.ordProcStatusText, Visibility.Visible, s, Brushes.Gray)
        WriteLog(s, False)

        Dim last_sync_ As Date
        Dim blnFirstSync As Boolean = False
        ' Oldest date the query ever asks for, for example six months before now when data_months
        ' is 6. It is also the start value on the first run.
        Dim invMinDate As Date = DateAdd(DateInterval.Month, -data_months, Now())
        Dim newLastSync As Date = invMinDate

        If last_sync.ContainsKey(LST_STR) Then
            last_sync_ = last_sync(LST_STR)
            ' Stepping back 10 seconds overlaps the previous run, so edits stamped right at the
            ' boundary are fetched again rather than missed. Example with data_months 6: a time
            ' stored 3 months ago becomes 3 months ago minus 10 s, is not clamped, and the
            ' modified-date filter is used. A time stored 8 months ago is clamped to the window
            ' start, which switches the query to transaction dates.
            last_sync_ = DateAdd(DateInterval.Second, -10, last_sync_)
            If last_sync_ < invMinDate Then
                last_sync_ = invMinDate
            End If
        Else
            ' On the first order sync the window start is recorded, so later runs find the key.
            last_sync.Add(LST_STR, newLastSync)
            last_sync_ = newLastSync
        End If

        ' This is true on the first run and when the clamp above replaced the stored time, that
        ' is, when the stored time was older than the data window. Such a run filters orders by
        ' transaction date instead of modified date.
        If last_sync_ = newLastSync Then
            blnFirstSync = True
        End If

        ' Taken before the query runs, so anything changed while QuickBooks answers is newer than
        ' the time stored for the next run.
        Dim newSyncTime As Int32 = UnixTime(Now())

        Dim requestMsgSet As IMsgSetRequest = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        ' roeContinue lets the deleted query run even when the order query fails, so responses at
        ' index 0 and 1 both exist for the status check below.
        requestMsgSet.Attributes.OnError = ENRqOnError.roeContinue
        Dim SalesOrderQ As ISalesOrderQuery = requestMsgSet.AppendSalesOrderQueryRq()
        Dim TxnDeletedQ As ITxnDeletedQuery = requestMsgSet.AppendTxnDeletedQueryRq()
        Dim qbReqXML As String
        Dim responseMsgSet As IMsgSetResponse
        Dim response As IResponse
        Dim respResultXML As String
        Dim iTotRecords, iRecordCount, iDelCount As Integer
        Dim strJson As String
        Dim dataSize As Integer

        With SalesOrderQ
            If Not blnFirstSync Then
                'get records changed since last sync
                .ORTxnNoAccountQuery.TxnFilterNoAccount.ORDateRangeFilter.ModifiedDateRangeFilter.FromModifiedDate.SetValue(last_sync_, False)
            Else
                ' In first-sync mode orders are chosen by transaction date from the window start,
                ' whenever they were last edited.
                .ORTxnNoAccountQuery.TxnFilterNoAccount.ORDateRangeFilter.TxnDateRangeFilter.ORTxnDateRangeFilter.TxnDateFilter.FromTxnDate.SetValue(last_sync_)
            End If
            .IncludeLineItems.SetValue(True)
            ' Asks for data extension values with owner ID 0 to come back with each order.
            .OwnerIDList.Add("0")
        End With

        With TxnDeletedQ
            .TxnDelTypeList.Add(ENTxnDelType.tdtSalesOrder)
            ' Deletions use the same start time as the order query, in both modes.
            .DeletedDateRangeFilter.FromDeletedDate.SetValue(last_sync_, False)
        End With

        ' The queries stay attached to requestMsgSet, so only the local references are dropped
        ' here.
        SalesOrderQ = Nothing
        TxnDeletedQ = Nothing

        qbReqXML = requestMsgSet.ToXMLString()

        iTotRecords = 0
        iRecordCount = 0
        iDelCount = 0
        strJson = ""
        dataSize = 0

        Try
            responseMsgSet = SessionManager.DoRequests(requestMsgSet)

            ' And binds before Or, so each part reads as (nonzero code with Error severity) Or
            ' code 500. The order and deleted responses are both checked, and a code with Info or
            ' Warn severity passes.
            If responseMsgSet.ResponseList.GetAt(0).StatusCode <> 0 And responseMsgSet.ResponseList.GetAt(0).StatusSeverity = "Error" Or
            responseMsgSet.ResponseList.GetAt(0).StatusCode = 500 Or
            responseMsgSet.ResponseList.GetAt(1).StatusCode <> 0 And responseMsgSet.ResponseList.GetAt(1).StatusSeverity = "Error" Or
            responseMsgSet.ResponseList.GetAt(1).StatusCode = 500 Then
                WriteLog("Error: " & responseMsgSet.ResponseList.GetAt(0).StatusMessage, False)
                mainWin.setVisBtn(mainWin.btnOrdSetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.ordPrg, Visibility.Hidden)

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
            Dim salesOrderRetList As ISalesOrderRetList = response.Detail

            ' When no orders match, Detail can be Nothing. The Count access then throws, the
            ' exception is swallowed and the count stays 0. The deleted list below is handled the
            ' same way.
            Try
                iRecordCount = salesOrderRetList.Count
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
                ' The whole response set is turned into one compact JSON string, orders and
                ' deletions together, so a run with only deletions still uploads.
                strJson = JsonConvert.SerializeXmlNode(doc, Newtonsoft.Json.Formatting.None)

                If iRecordCount > 0 Then
                    ' Kilobytes are rounded with the half-to-even rule of Math.Round. For example,
                    ' 2,560 bytes is 2.5 and becomes 2, and 3,584 bytes is 3.5 and becomes 4. The
                    ' value stays 0 when only deletions were found.
                    dataSize = Math.Round(Encoding.ASCII.GetByteCount(strJson) / 1024, 0)
                    WriteLog("Serialized " & iRecordCount & " sales order records, " & dataSize & " kilobytes.", False)
                Else
                    WriteLog("Serialized " & iDelCount & " deleted records.", False)
                End If

            Else
                WriteLog("No records found", False)
            End If

            mainWin.setMDIconAttr(mainWin.ordProcIcon, MaterialDesignThemes.Wpf.PackIconKind.DatabaseSync, Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.ordProcStatusText, Visibility.Visible, "", Brushes.Black)

        Catch ex As Exception
            WriteLog("Error: " & ex.Message, False)
            mainWin.setVisBtn(mainWin.btnOrdSetLastSync, Visibility.Visible)
            mainWin.setVisPrg(mainWin.ordPrg, Visibility.Hidden)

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

            ' Adds to a running total held outside this method and shared with the other syncs.
            syncJobTotRecords += iTotRecords
            ' On a run with only deletions, iconVis hides the pending badge.
            mainWin.setQBPendingBadge(mainWin.badgeOrdMods, iconVis, iRecordCount)

            If singleSync Then
                ' Only a single sync opens its own job. Otherwise the syncJob already held in
                ' shared state is used.
                syncJob = getNewSync("ord")
            End If

            newSyncStarted = False

            mainWin.setMDIconAttr(mainWin.ordProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Upload, Brushes.Green, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.ordProcStatusText, Visibility.Visible, iconTip, Brushes.Gray)


            ' newSyncTime is sent to the server as lastSync instead of being saved here.
            ' singleSync is written into the URL as True or False.
            Dim App_Endpoint = syncAPIEndpoint & "qbSalesOrders?" & "jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & dataSize & "&lastSync=" & newSyncTime & "&recordCount=" & iRecordCount & "&delCount=" & iDelCount

            Dim result As PostResult
            result = uploadData(App_Endpoint, strJson, "Sales Orders")

            If Not result.success Then
                mainWin.setMDIconAttr(mainWin.ordProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Upload, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.ordProcStatusText, Visibility.Visible, result.httpStatusResult, Brushes.Red)
                WriteLog(result.errors, False)
            Else
                If singleSync Then
                    startJobProcessing(syncJob.jobId)
                End If
                mainWin.setCardBackground(mainWin.cardOrd, True)
                mainWin.setQBPendingBadge(mainWin.badgeOrdMods, Visibility.Visible, iRecordCount)
                mainWin.setMDIconAttr(mainWin.ordProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Cogs, Brushes.DarkGreen, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.ordProcStatusText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)
            End If

        Else
            newSyncStarted = False
            ' With nothing to upload, the time taken before the query is stored right away.
            setSyncTime(LST_STR, newSyncTime, Visibility.Hidden)

            If singleSync Then
                mainWin.setVisBtn(mainWin.btnCancelSyncJob, Visibility.Hidden)
                mainWin.enableSyncControls()
                ' Restarts auto sync only when it is switched on and its timer is not already
                ' running.
                If blnAutoSyncEnabled And (Not mainWin.autoSyncTimer.IsEnabled) Then
                    mainWin.resetAutoSync()
                End If
                mainWin.setTextBlockAttr(mainWin.txtNextSync, Visibility.Hidden, "Sync In Progress", Brushes.Red)
            Else
                mainWin.setQBPendingBadge(mainWin.badgeOrdMods, Visibility.Hidden, iRecordCount)
                mainWin.setMDIconAttr(mainWin.ordProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Upload, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.ordProcStatusText, Visibility.Visible, "", Brushes.Red)
                mainWin.setVisPrg(mainWin.ordPrg, Visibility.Hidden)
            End If
        End If
        ' Every path that did not return early ends here, so the progress bar is hidden even where
        ' the branch above already did so.
        mainWin.setVisPrg(mainWin.ordPrg, Visibility.Hidden)
    End Sub

End Module
End Namespace
