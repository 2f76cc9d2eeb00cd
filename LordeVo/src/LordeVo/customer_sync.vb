' Moves customer records between a QB company file and a remote sync API in both directions, and
' reports each step on the main window's customer card. sync_customers reads deleted and modified
' customers from QB since the last stored sync time. It pages through them with a QB iterator and
' uploads each page as JSON under the shared sync job. inboundSync pulls pending customer adds and
' changes from the API and applies each one through customerAdd or customerUpdate; these queue the
' resulting ListIDs and edit sequences in cusUpdateItems, which portalFeedback posts back and
' clears on success. syncBalUpdate reads the balances the API asks for and uploads them, and every
' routine relies on an open SessionManager session and on shared state such as syncJob, last_sync
' and mainWin.
Imports QBFC14Lib
Imports Galdetec.Data.Integrations.Accounting.QBD
Imports Galdetec.Data.Integrations.Accounting.QBD.Sync
Imports Newtonsoft.Json
Imports System.IO
Imports System.Net
Imports System.Xml
Imports System.Windows
Imports System.Windows.Media

Namespace LordeVo
Module customer_sync
    ''' <summary>
    ''' Queue of add and change results built by customerAdd and customerUpdate. It lives across
    ''' inboundSync runs and only a successful portalFeedback empties it, so results from a failed
    ''' feedback post stay queued and are sent again with the next batch.
    ''' </summary>
    Private cusUpdateItems As New List(Of UpdateItem)
    ''' <summary>
    ''' Key for this data type. It indexes dataElements, is passed to getNewSync when a job is
    ''' opened, and is sent as dataType to updateFeedback.
    ''' </summary>
    Private elementName As String = "cus"
    ''' <summary>
    ''' Outbound sync. blnSecondarySync stops a single sync from opening a new job, and
    ''' blnIsFinalElement makes a single sync call startJobProcessing at the end. Every failure path
    ''' does the same things before exiting: it hides the progress bar, shows the set-last-sync
    ''' button, and in single-sync mode re-enables controls and restarts auto sync. No failure path
    ''' stores a new sync time.
    ''' </summary>
    Public Sub sync_customers(blnSecondarySync As Boolean, blnIsFinalElement As Boolean)
        ' Key under which last_sync holds this element's previous sync time. The same key goes to
        ' setSyncTime when a run finds nothing to upload.
        Dim qbElementName As String = "last_sync_cus"

        mainWin.setVisPrg(mainWin.cusPrg, Visibility.Visible)
        Dim statusText = "Getting changes from QB..."
        mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.GoogleCirclesCommunities, Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, statusText, Brushes.Gray)
        WriteLog(statusText)

        Dim queryStartDate As Date
        ' Floor for every query. No start date earlier than this is used, and a first run starts
        ' here, which means every customer in the file is read.
        Dim strtdatestr As String = "1980-01-01 00:00:00"
        Dim strtdate As DateTime = Date.Parse(strtdatestr)
        ' enddate holds the same floor value. It is what gets stored in last_sync on the first
        ' run.
        Dim enddate As DateTime = strtdate

        If last_sync.ContainsKey(qbElementName) Then
            queryStartDate = last_sync.Item(qbElementName)
            ' With a stored time of 12:00:00 the query starts at 11:59:50, so records modified in
            ' the 10 seconds before the stored time are read again. A stored time within 10
            ' seconds of the floor is clamped back to the floor.
            queryStartDate = DateAdd(DateInterval.Second, -10, queryStartDate)
            If queryStartDate < strtdate Then
                queryStartDate = strtdate
            End If
        Else
            ' On first run, the floor date is stored under this key and used as the start date.
            last_sync.Add(qbElementName, enddate)
            queryStartDate = enddate
        End If

        ' Captured once, before any QB query. Every upload in this run sends this same lastSync
        ' value, and setSyncTime stores it when the run is empty.
        Dim unixTimeNow As Integer = UnixTime(Now)

        Dim msgset As IMsgSetRequest
        Dim wresp As IMsgSetResponse
        Dim resp As IResponse
        Dim xmlresp As String
        Dim xd As XmlDocument

        ' totRecordCount adds up deleted rows and customer rows across all pages; at the end it
        ' decides whether the run leaves a pending job or records a new sync time.
        ' syncJobTotRecords is the shared running total for the job.
        Dim totRecordCount As Integer = 0
        Dim recordCount As Integer = 0
        Dim custRecordCount As Integer = 0
        Dim iteratorId As String = ""
        Dim iteratorRemainingCount As Integer = 0
        Dim moreData As Boolean = True
        Dim jsonContent As String = ""
        Dim dataSize As Integer = 0

        'start new sync
        If singleSync = True And blnSecondarySync = False Then
            ' Only a single sync that is not secondary opens a new job. A secondary sync, or one
            ' run as part of a multi-element sync, adds its uploads to the syncJob already held in
            ' shared state.
            syncJob = getNewSync(elementName)
        End If
        newSyncStarted = False

        ' One message set serves the delete query and then, after ClearRequests, the paged
        ' customer query, so the OnError setting below applies to both.
        msgset = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        ' roeContinue tells QB to keep processing after a request error. The code checks each
        ' response's status itself.
        msgset.Attributes.OnError = ENRqOnError.roeContinue

        'deleted records
        If Math.Abs(DateDiff(DateInterval.Day, queryStartDate, strtdate)) > 1 Then
            Dim delRq = msgset.AppendListDeletedQueryRq
            With delRq
                ' Restricts the deletion list to customers removed on or after the start date.
                .ListDelTypeList.Add(ENListDelType.ldtCustomer)
                .DeletedDateRangeFilter.FromDeletedDate.SetValue(queryStartDate, False)
            End With
            Try
                wresp = SessionManager.DoRequests(msgset)

                ' The working status is cleared as soon as a response arrives, before it is
                ' examined.
                mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.GoogleCirclesCommunities, Brushes.Green, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, "", Brushes.Black)
                ' VB's And binds tighter than Or, so this reads as (non-zero code And severity
                ' Error) Or code 500. A non-zero status with any other severity passes, and code
                ' 500 fails whatever its severity. Every QB response in this module is tested the
                ' same way.
                If wresp.ResponseList.GetAt(0).StatusCode <> 0 And
                   wresp.ResponseList.GetAt(0).StatusSeverity = "Error" Or
                   wresp.ResponseList.GetAt(0).StatusCode = 500 Then
                    WriteLog("Error: " + wresp.ResponseList.GetAt(0).StatusMessage)
                    mainWin.setVisBtn(mainWin.btnCusSetLastSync, Visibility.Visible)
                    mainWin.setVisPrg(mainWin.cusPrg, Visibility.Hidden)
                    'enable some controls on main form
                    If singleSync Then
                        mainWin.enableSyncControls()
                    End If
                    'restart auto sync timer if enabled
                    If singleSync And blnAutoSyncEnabled Then
                        mainWin.resetAutoSync()
                    End If
                    Exit Sub
                End If

                xmlresp = wresp.ToXMLString
                resp = wresp.ResponseList.GetAt(0)
                ' The deleted list is read only for its count. If reading Count throws, the
                ' response counts as zero records and nothing is serialized or uploaded.
                Dim delRetList = CType(resp.Detail, IListDeletedRetList)
                Try
                    recordCount = delRetList.Count
                Catch ex As Exception
                    recordCount = 0
                End Try
                ' Deletes count toward the run total. A run that found only deletions therefore
                ' still ends with the job pending rather than storing a new sync time.
                totRecordCount += recordCount
                syncJobTotRecords += recordCount
                If recordCount > 0 Then
                    xd = New XmlDocument()
                    xd.LoadXml(xmlresp)
                    ' The whole response XML, envelope included, is converted to JSON, not only
                    ' the deleted list, so the server receives the QB response structure.
                    jsonContent = JsonConvert.SerializeXmlNode(xd, Newtonsoft.Json.Formatting.None)
                    ' Size in kilobytes of the ASCII byte count, rounded with ties to even. 1536
                    ' bytes is 1.5 and reports 2. 2560 bytes is 2.5 and also reports 2. Anything
                    ' up to 512 bytes reports 0.
                    dataSize = Math.Round((Text.Encoding.ASCII.GetByteCount(jsonContent) / 1024), 0)
                    WriteLog("Serialized " & recordCount & " deleted records, " & dataSize & " kilobytes.")
                Else
                    WriteLog("No deleted records found")
                End If
            Catch ex As Exception
                WriteLog("Error: " + ex.Message)
                mainWin.setVisBtn(mainWin.btnCusSetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.cusPrg, Visibility.Hidden)
                'enable some controls on main form
                If singleSync Then
                    mainWin.enableSyncControls()
                End If
                'restart auto sync timer if enabled
                If singleSync And blnAutoSyncEnabled Then
                    mainWin.resetAutoSync()
                End If
                Exit Sub
            End Try

            ' The delete batch is posted before any customer query is made.
            If recordCount > 0 Then
                Dim statusText2 = "Uploading deletes..."
                mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.TransitConnectionVariant, Brushes.Green, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, statusText2, Brushes.Gray)

                ' singleSync concatenates as True or False, and isDeletes=true marks this post as
                ' the deletion batch. jobId, dataSize and lastSync come from the same shared
                ' values the customer pages use.
                Dim url = syncAPIEndpoint & "qbCustomers?jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & dataSize & "&lastSync=" & unixTimeNow & "&recordCount=" & recordCount & "&isDeletes=true"
                Dim uploadResults As Galdetec.Data.App.PostResult = uploadData(url, jsonContent, "Customers")
                ' A failed delete upload stops the run before customers are queried and records no
                ' new sync time, so the next run starts from the same point.
                If uploadResults.success = False Then
                    mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.TransitConnectionVariant, Brushes.Blue, Visibility.Hidden)
                    mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, uploadResults.httpStatusResult, Brushes.Red)
                    WriteLog(uploadResults.errors)
                    mainWin.setVisBtn(mainWin.btnCusSetLastSync, Visibility.Visible)
                    mainWin.setVisPrg(mainWin.cusPrg, Visibility.Hidden)
                    'enable some controls on main form
                    If singleSync Then
                        mainWin.enableSyncControls()
                    End If
                    'restart auto sync timer if enabled
                    If singleSync And blnAutoSyncEnabled Then
                        mainWin.resetAutoSync()
                    End If
                    Exit Sub
                End If
            End If
        End If

        ' Drops the delete request so the next DoRequests sends only the customer query. The
        ' roeContinue attribute set earlier stays.
        msgset.ClearRequests()

        Dim CustomerQ As ICustomerQuery
        CustomerQ = msgset.AppendCustomerQueryRq

        With CustomerQ
            ' asAll includes inactive customers, so deactivations are sent too. FromModifiedDate
            ' selects anything added or edited since the start date, and MaxReturned sets the page
            ' size for the iterator.
            .ORCustomerListQuery.CustomerListFilter.ActiveStatus.SetValue(ENActiveStatus.asAll)
            .ORCustomerListQuery.CustomerListFilter.FromModifiedDate.SetValue(queryStartDate, False)
            .ORCustomerListQuery.CustomerListFilter.MaxReturned.SetValue(maxQBRecCount)
            ' Owner ID 0 asks QB to return data-extension values with each customer.
            .OwnerIDList.Add("0")
            ' itStart opens a QB iterator. The iterator ID and remaining count in the response
            ' drive the loop below, where each later request continues it with itContinue.
            .iterator.SetValue(ENiterator.itStart)
        End With

        'do initial query against qb...
        Try
            wresp = SessionManager.DoRequests(msgset)
            resp = wresp.ResponseList.GetAt(0)
            With resp
                If .StatusCode <> 0 And .StatusSeverity = "Error" Or .StatusCode = 500 Then
                    WriteLog("Error: " + .StatusMessage)
                    moreData = False
                    mainWin.setVisBtn(mainWin.btnCusSetLastSync, Visibility.Visible)
                    mainWin.setVisPrg(mainWin.cusPrg, Visibility.Hidden)
                    'enable some controls on main form
                    If singleSync Then
                        mainWin.enableSyncControls()
                    End If
                    'restart auto sync timer if enabled
                    If singleSync And blnAutoSyncEnabled Then
                        mainWin.resetAutoSync()
                    End If
                    Exit Sub
                End If
                ' A remaining count of 0 means this page was the last one, and the loop below
                ' never runs. For example, 40 matching customers with a page size of 100 arrive in
                ' one page with 0 remaining.
                iteratorId = .iteratorID
                iteratorRemainingCount = .iteratorRemainingCount
                If iteratorRemainingCount = 0 Then
                    moreData = False
                End If
            End With

            xmlresp = wresp.ToXMLString
            Dim custRetList = CType(resp.Detail, ICustomerRetList)
            ' Same fallback as for deletes. A page whose count cannot be read counts as zero and
            ' is neither serialized nor uploaded.
            Try
                custRecordCount = custRetList.Count
            Catch ex As Exception
                custRecordCount = 0
            End Try

            totRecordCount += custRecordCount
            syncJobTotRecords += custRecordCount
            If moreData = True Then
                ' The bar shows this page against this page plus what remains, not a running
                ' total. A first page of 100 with 250 remaining shows 100 of 350, and the next
                ' page of 100 with 150 remaining shows 100 of 250. The bar is hidden once nothing
                ' remains.
                mainWin.setProgressBarAttr(mainWin.pbarCus, custRecordCount, custRecordCount + iteratorRemainingCount, Visibility.Visible, Brushes.Green)
            Else
                mainWin.setProgressBarAttr(mainWin.pbarCus, 0, 0, Visibility.Hidden, Brushes.Green)
            End If

            If custRecordCount > 0 Then
                xd = New XmlDocument()
                xd.LoadXml(xmlresp)
                ' As with deletes, the full response XML is converted, so each upload carries one
                ' whole QB page.
                jsonContent = JsonConvert.SerializeXmlNode(xd, Newtonsoft.Json.Formatting.None)
                dataSize = Math.Round((Text.Encoding.ASCII.GetByteCount(jsonContent) / 1024), 0)
                WriteLog("Serialized " & custRecordCount & " " & dataElements.Item("cus").description & " records, " & dataSize & " kilobytes.")
            Else
                WriteLog("No records found")
            End If
            mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.GoogleCirclesCommunities, Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, "", Brushes.Black)
        Catch ex As Exception
            WriteLog("Error: " + ex.Message)
            mainWin.setVisBtn(mainWin.btnCusSetLastSync, Visibility.Visible)
            mainWin.setVisPrg(mainWin.cusPrg, Visibility.Hidden)
            'enable some controls on main form
            If singleSync Then
                mainWin.enableSyncControls()
            End If
            'restart auto sync timer if enabled
            If singleSync And blnAutoSyncEnabled Then
                mainWin.resetAutoSync()
            End If
            moreData = False
            Exit Sub
        End Try

        ' Each page is uploaded as soon as it is read, before the next page is requested, so only
        ' one page of JSON is held at a time. A failed upload ends the run with earlier pages
        ' already posted and no new sync time stored.
        If custRecordCount > 0 Then
            Dim statusText2 = "Uploading data..."
            mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.TransitConnectionVariant, Brushes.Green, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, statusText2, Brushes.Gray)

            ' Same form as the delete upload, but with isDeletes=false and this page's count.
            ' Every page in the run sends the same jobId and lastSync.
            Dim url = syncAPIEndpoint & "qbCustomers?jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & dataSize & "&lastSync=" & unixTimeNow & "&recordCount=" & custRecordCount & "&isDeletes=false"
            Dim uploadResults As Galdetec.Data.App.PostResult = uploadData(url, jsonContent, "Customers")
            If uploadResults.success = False Then
                mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.TransitConnectionVariant, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, uploadResults.httpStatusResult, Brushes.Red)
                WriteLog(uploadResults.errors)
                mainWin.setVisBtn(mainWin.btnCusSetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.cusPrg, Visibility.Hidden)
                'enable some controls on main form
                If singleSync Then
                    mainWin.enableSyncControls()
                End If
                'restart auto sync timer if enabled
                If singleSync And blnAutoSyncEnabled Then
                    mainWin.resetAutoSync()
                End If
                Exit Sub
            End If
        End If

        'continue to iterate if more data
        While moreData = True
            With CustomerQ
                .iteratorID.SetValue(iteratorId)
                .iterator.SetValue(ENiterator.itContinue)
            End With

            Try
                wresp = SessionManager.DoRequests(msgset)
                resp = wresp.ResponseList.GetAt(0)
                With resp
                    If .StatusCode <> 0 And .StatusSeverity = "Error" Or .StatusCode = 500 Then
                        WriteLog("Error: " + .StatusMessage)
                        moreData = False
                        mainWin.setVisBtn(mainWin.btnCusSetLastSync, Visibility.Visible)
                        mainWin.setVisPrg(mainWin.cusPrg, Visibility.Hidden)
                        'enable some controls on main form
                        If singleSync Then
                            mainWin.enableSyncControls()
                        End If
                        'restart auto sync timer if enabled
                        If singleSync And blnAutoSyncEnabled Then
                            mainWin.resetAutoSync()
                        End If
                        Exit Sub
                    End If
                    ' The iterator ID is refreshed from each response, and the loop ends once a
                    ' response reports 0 remaining.
                    iteratorId = .iteratorID
                    iteratorRemainingCount = .iteratorRemainingCount
                    If iteratorRemainingCount = 0 Then
                        moreData = False
                    End If
                End With
                xmlresp = wresp.ToXMLString
                Dim custRetList = CType(resp.Detail, ICustomerRetList)
                ' Reset before the Try so a page whose count cannot be read counts as zero.
                ' Otherwise the previous page's count would carry into the totals and the upload.
                custRecordCount = 0
                Try
                    custRecordCount = custRetList.Count
                Catch ex As Exception
                End Try
                totRecordCount += custRecordCount
                syncJobTotRecords += custRecordCount
                If moreData = True Then
                    mainWin.setProgressBarAttr(mainWin.pbarCus, custRecordCount, custRecordCount + iteratorRemainingCount, Visibility.Visible, Brushes.Green)
                Else
                    mainWin.setProgressBarAttr(mainWin.pbarCus, 0, 0, Visibility.Hidden, Brushes.Green)
                End If

                ' Serialization overwrites jsonContent and dataSize for each page, so the upload
                ' below always sends the current page only.
                If custRecordCount > 0 Then
                    xd = New XmlDocument()
                    xd.LoadXml(xmlresp)
                    jsonContent = JsonConvert.SerializeXmlNode(xd, Newtonsoft.Json.Formatting.None)
                    dataSize = Math.Round((Text.Encoding.ASCII.GetByteCount(jsonContent) / 1024), 0)
                    WriteLog("Serialized " & custRecordCount & " " & dataElements(elementName).description & " records, " & dataSize & " kilobytes.")
                Else
                    WriteLog("No records found")
                End If
                mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.GoogleCirclesCommunities, Brushes.Green, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, "", Brushes.Black)
            Catch ex As Exception
                WriteLog("Error: " + ex.Message)
                mainWin.setVisBtn(mainWin.btnCusSetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.cusPrg, Visibility.Hidden)
                'enable some controls on main form
                If singleSync Then
                    mainWin.enableSyncControls()
                End If
                'restart auto sync timer if enabled
                If singleSync And blnAutoSyncEnabled Then
                    mainWin.resetAutoSync()
                End If
                moreData = False
                Exit Sub
            End Try

            ' Same upload and failure handling as for the first page. A failure here leaves the
            ' earlier pages posted under the job.
            If custRecordCount > 0 Then
                Dim statusText2 = "Uploading data..."
                mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.TransitConnectionVariant, Brushes.Green, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, statusText2, Brushes.Gray)

                Dim url = syncAPIEndpoint & "qbCustomers?jobId=" & syncJob.jobId & "&isSingle=" & singleSync & "&dataSize=" & dataSize & "&lastSync=" & unixTimeNow & "&recordCount=" & custRecordCount & "&isDeletes=false"
                Dim uploadResults As Galdetec.Data.App.PostResult = uploadData(url, jsonContent, "Customers")
                If uploadResults.success = False Then
                    mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.TransitConnectionVariant, Brushes.Blue, Visibility.Hidden)
                    mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, uploadResults.httpStatusResult, Brushes.Red)
                    WriteLog(uploadResults.errors)
                    mainWin.setVisBtn(mainWin.btnCusSetLastSync, Visibility.Visible)
                    mainWin.setVisPrg(mainWin.cusPrg, Visibility.Hidden)
                    'enable some controls on main form
                    If singleSync Then
                        mainWin.enableSyncControls()
                    End If
                    'restart auto sync timer if enabled
                    If singleSync And blnAutoSyncEnabled Then
                        mainWin.resetAutoSync()
                    End If
                    Exit Sub
                End If
            End If

        End While

        CustomerQ = Nothing

        ' Anything found, deletes included, leaves the card pending with the total on the badge,
        ' and this branch records no sync time. Only an empty run stores unixTimeNow through
        ' setSyncTime.
        If totRecordCount > 0 Then
            mainWin.setCardBackground(mainWin.cardCus, True)
            mainWin.setQBPendingBadge(mainWin.badgeCusMods, Nothing, totRecordCount)
            mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Rocket, Brushes.DarkGreen, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)
        Else
            Call setSyncTime(qbElementName, unixTimeNow, Visibility.Hidden)
            ' custRecordCount is necessarily 0 in this branch, because the total is a sum of
            ' non-negative counts.
            mainWin.setQBPendingBadge(mainWin.badgeCusMods, Visibility.Hidden, custRecordCount)
            mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.TransitConnectionVariant, Brushes.Blue, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, "", Brushes.Red)

            mainWin.setVisPrg(mainWin.cusPrg, Visibility.Hidden)
        End If

        If singleSync Then
            ' In single-sync mode the final element passes the job ID to startJobProcessing
            ' whatever its own total was.
            If blnIsFinalElement = True Then
                startJobProcessing(syncJob.jobId)
            End If

            ' When nothing was found and this is the final element, the run also logs and calls
            ' MotherShipPing.
            If totRecordCount = 0 And blnIsFinalElement = True Then
                WriteLog("No records to process")
                checkConnection.MotherShipPing()
            End If
        End If

        ' Hides the bar in every completed run, including the pending branch, which left it
        ' visible.
        mainWin.setVisPrg(mainWin.cusPrg, Visibility.Hidden)
    End Sub

    ''' <summary>
    ''' Pulls customer changes queued on the server, applies each one to QB, and reports the
    ''' resulting IDs back. It does nothing unless dataElements shows pending inbound adds or
    ''' updates for this element.
    ''' </summary>
    Public Sub inboundSync()
        If Not (dataElements(elementName).inboundAdds > 0 Or dataElements(elementName).inboundUpdates > 0) Then
            Exit Sub
        End If

        mainWin.setVisPrg(mainWin.cusPrg, Visibility.Visible)

        Dim statusText = "Fetching Customers..."
        WriteLog(statusText)
        mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.ClipboardArrowLeftOutline, Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, statusText, Brushes.Black)
        Dim api_url As String = syncAPIEndpoint & "qbCustomers"
        Dim request As WebRequest
        ' GET on the same qbCustomers resource the outbound sync posts to. The sync key goes in
        ' the Authorization header, and the call may take up to 120 seconds.
        request = WebRequest.Create(api_url)
        With request
            .Headers.Add("Authorization: " & sync_key)
            .Method = "Get"
            .Timeout = 120000
        End With
        Dim rawresp As String
        Try
            ' Response and reader are both disposed before parsing. A network failure or an HTTP
            ' error status throws into the Catch, which reports it and leaves QB untouched.
            Using response As WebResponse = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
                rawresp = reader.ReadToEnd()
            End Using
            request = Nothing
        Catch ex As Exception
            mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.ClipboardArrowLeftOutline, Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, ex.Message, Brushes.Red)
            mainWin.setVisPrg(mainWin.cusPrg, Visibility.Hidden)
            request = Nothing
            WriteLog("Error retrieving customers: " & ex.Message)
            Exit Sub
        End Try

        mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.DatabaseSync, Brushes.DarkGreen, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, "Updating QuickBooks...", Brushes.Black)

        ' The body must be a JSON array of Customer objects. Each one's added flag picks the path
        ' below: True creates a new QB customer, and anything else modifies the customer whose
        ' ListID is in Id.
        Dim customers As IEnumerable(Of Customer) = JsonConvert.DeserializeObject(Of IEnumerable(Of Customer))(rawresp)

        ' Each customer is handled on its own. customerAdd and customerUpdate log and return on
        ' failure, so one bad record does not stop the rest; it simply adds no entry to
        ' cusUpdateItems.
        For Each c In customers
            If c.added = True Then
                'add
                customerAdd(c)
            Else
                'update
                customerUpdate(c)
            End If
        Next

        mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.DatabaseSync, Brushes.DarkGreen, Visibility.Hidden)
        mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Hidden, "", Brushes.Black)

        ' Feedback is sent only when the queue holds at least one result, from this run or from an
        ' earlier run whose feedback post failed.
        If cusUpdateItems.Count > 0 Then
            portalFeedback()
        End If

        mainWin.setVisPrg(mainWin.cusPrg, Visibility.Hidden)
    End Sub

    ''' <summary>
    ''' A QB modify request must carry the customer's current EditSequence. This method therefore
    ''' first queries the customer by ListID for that value alone, then sends a CustomerMod with the
    ''' server's field values.
    ''' </summary>
    Private Sub customerUpdate(customer As Customer)
        Dim msgset = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        Dim CustomerQ = msgset.AppendCustomerQueryRq

        With CustomerQ
            .ORCustomerListQuery.ListIDList.Add(customer.Id)
            ' IncludeRetElementList trims the returned customer to its EditSequence, so the lookup
            ' does not fetch the full record.
            .IncludeRetElementList.Add("EditSequence")
        End With

        Dim wresp As IMsgSetResponse
        Try
            wresp = SessionManager.DoRequests(msgset)
            If wresp.ResponseList.GetAt(0).StatusCode <> 0 And wresp.ResponseList.GetAt(0).StatusSeverity = "Error" Or wresp.ResponseList.GetAt(0).StatusCode = 500 Then
                WriteLog("Error updating customer: " & customer.customerName & ": " & wresp.ResponseList.GetAt(0).StatusMessage)
                Exit Sub
            End If
        Catch ex As Exception
            WriteLog("Error updating customer " & customer.customerName & ": " & ex.Message)
            Exit Sub
        End Try

        Dim respList = wresp.ResponseList
        Dim resp As IResponse = wresp.ResponseList.GetAt(0)
        Dim custRetList = CType(resp.Detail, ICustomerRetList)
        ' The first returned record supplies the edit sequence, which the modify request below
        ' must carry.
        Dim custRet = custRetList.GetAt(0)

        Dim editSequence As String = custRet.EditSequence.GetValue

        custRet = Nothing
        resp = Nothing
        respList = Nothing

        ' Clears the lookup from the message set and reuses it for the modify request alone.
        msgset.ClearRequests()
        Dim custMod = msgset.AppendCustomerModRq
        With custMod
            .ListID.SetValue(customer.Id)
            .EditSequence.SetValue(editSequence)
            ' AccountNumber, JobDesc and JobStatus are each set inside their own Try. A value that
            ' SetValue rejects is left out of the request instead of aborting the whole update.
            Try
                .AccountNumber.SetValue(customer.accountNumber)
            Catch ex As Exception
            End Try
            ' An empty parentId or customerTypeId leaves that reference out of the request, so the
            ' parent or type QB already holds stays as it is.
            If customer.parentId <> "" Then
                .ParentRef.ListID.SetValue(customer.parentId)
            End If
            If customer.customerTypeId <> "" Then
                .CustomerTypeRef.ListID.SetValue(customer.customerTypeId)
            End If
            .CompanyName.SetValue(customer.companyName)
            .Name.SetValue(customer.customerName)
            .Contact.SetValue(customer.contact_name)
            .FirstName.SetValue(customer.first_name)
            .MiddleName.SetValue(customer.middle_name)
            .LastName.SetValue(customer.last_name)
            Try
                .JobDesc.SetValue(customer.jobDesc)
            Catch ex As Exception
            End Try
            ' For a Date, Nothing is the type's default value, so a customer with no start date
            ' sends none.
            If customer.jobStartDate <> Nothing Then
                .JobStartDate.SetValue(customer.jobStartDate)
            End If
            Try
                .JobStatus.SetValue(customer.jobStatus)
            Catch ex As Exception
            End Try
            ' Only a positive limit is sent. Zero or a negative value leaves out the CreditLimit
            ' element, and QB keeps its stored limit.
            If customer.creditLimit > 0 Then
                .CreditLimit.SetValue(customer.creditLimit)
            End If
            ' Unlike the add path, every address and contact field is set on update, and empty
            ' states and other blank values are sent as well.
            .BillAddress.Addr1.SetValue(customer.billingAddress.address1)
            .BillAddress.Addr2.SetValue(customer.billingAddress.address2)
            .BillAddress.Addr3.SetValue(customer.billingAddress.address3)
            .BillAddress.City.SetValue(customer.billingAddress.city)
            .BillAddress.State.SetValue(customer.billingAddress.state)
            .BillAddress.PostalCode.SetValue(customer.billingAddress.postalCode)
            .BillAddress.Country.SetValue(customer.billingAddress.country)
            .ShipAddress.Addr1.SetValue(customer.ShippingAddress.address1)
            .ShipAddress.Addr2.SetValue(customer.ShippingAddress.address2)
            .ShipAddress.Addr3.SetValue(customer.ShippingAddress.address3)
            .ShipAddress.City.SetValue(customer.ShippingAddress.city)
            .ShipAddress.State.SetValue(customer.ShippingAddress.state)
            .ShipAddress.PostalCode.SetValue(customer.ShippingAddress.postalCode)
            .ShipAddress.Country.SetValue(customer.ShippingAddress.country)
            .Phone.SetValue(customer.phone)
            .AltPhone.SetValue(customer.altPhone)
            .AltContact.SetValue(customer.altContact)
            .Fax.SetValue(customer.fax)
            .Email.SetValue(customer.email)
        End With

        Try
            wresp = SessionManager.DoRequests(msgset)
            If wresp.ResponseList.GetAt(0).StatusCode <> 0 And wresp.ResponseList.GetAt(0).StatusSeverity = "Error" Or wresp.ResponseList.GetAt(0).StatusCode = 500 Then
                WriteLog("Error updating customer: " & customer.customerName & ": " & wresp.ResponseList.GetAt(0).StatusMessage)
                Exit Sub
            End If
        Catch ex As Exception
            WriteLog("Error updating customer " & customer.customerName & ": " & ex.Message)
            Exit Sub
        End Try
        respList = wresp.ResponseList
        resp = wresp.ResponseList.GetAt(0)
        ' A successful modify returns the single changed customer. Its new EditSequence is the one
        ' queued below.
        custRet = CType(resp.Detail, ICustomerRet)

        ' For a change, the temporary and real IDs are both the existing ListID. The edit sequence
        ' is the one QB issued for this modification.
        Dim updateItem As New UpdateItem
        With updateItem
            .updateType = "change"
            .tempID = customer.Id
            .id = customer.Id
            .editSequence = custRet.EditSequence.GetValue
        End With

        cusUpdateItems.Add(updateItem)

    End Sub

    ''' <summary>
    ''' Creates a new QB customer from a server record. It queues the pairing of the server's Id
    ''' with the ListID that QB assigns.
    ''' </summary>
    Private Sub customerAdd(customer As Customer)
        WriteLog("Adding: " & customer.customerName)
        Dim msgset = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        Dim custAdd = msgset.AppendCustomerAddRq

        With custAdd
            .Name.SetValue(customer.customerName)
            If customer.parentId <> "" Then
                .ParentRef.ListID.SetValue(customer.parentId)
            End If
            .CompanyName.SetValue(customer.companyName)
            .Contact.SetValue(customer.contact_name)
            .FirstName.SetValue(customer.first_name)
            .MiddleName.SetValue(customer.middle_name)
            .LastName.SetValue(customer.last_name)
            .BillAddress.Addr1.SetValue(customer.billingAddress.address1)
            .BillAddress.Addr2.SetValue(customer.billingAddress.address2)
            .BillAddress.Addr3.SetValue(customer.billingAddress.address3)
            .BillAddress.City.SetValue(customer.billingAddress.city)
            ' Empty states are left out rather than sent as empty values. The same applies to the
            ' shipping state below.
            If customer.billingAddress.state <> "" Then
                .BillAddress.State.SetValue(customer.billingAddress.state)
            End If
            .BillAddress.PostalCode.SetValue(customer.billingAddress.postalCode)
            .BillAddress.Country.SetValue(customer.billingAddress.country)
            ' The shipping address is sent only when the qbXML major version is 12 or later. On
            ' older versions the customer is created with a billing address only.
            If QBXMLMajorVersion >= 12 Then
                .ShipAddress.Addr1.SetValue(customer.ShippingAddress.address1)
                .ShipAddress.Addr2.SetValue(customer.ShippingAddress.address2)
                .ShipAddress.Addr3.SetValue(customer.ShippingAddress.address3)
                .ShipAddress.City.SetValue(customer.ShippingAddress.city)
                If customer.ShippingAddress.state <> "" Then
                    .ShipAddress.State.SetValue(customer.ShippingAddress.state)
                End If
                .ShipAddress.PostalCode.SetValue(customer.ShippingAddress.postalCode)
                .ShipAddress.Country.SetValue(customer.ShippingAddress.country)
            End If
            .Phone.SetValue(customer.phone)
            .AltPhone.SetValue(customer.altPhone)
            .AltContact.SetValue(customer.altContact)
            .Fax.SetValue(customer.fax)
            .Email.SetValue(customer.email)

            ' AccountNumber is set in its own Try, so a value SetValue rejects does not stop the
            ' add.
            Try
                .AccountNumber.SetValue(customer.accountNumber)
            Catch ex As Exception
            End Try

        End With

        Dim wresp As IMsgSetResponse
        Try
            wresp = SessionManager.DoRequests(msgset)
            ' On a failed add nothing is queued, so the feedback post carries no ListID for this
            ' record.
            If wresp.ResponseList.GetAt(0).StatusCode <> 0 And wresp.ResponseList.GetAt(0).StatusSeverity = "Error" Or wresp.ResponseList.GetAt(0).StatusCode = 500 Then
                WriteLog("Error updating customer: " & customer.customerName & ": " & wresp.ResponseList.GetAt(0).StatusMessage)
                Exit Sub
            End If
        Catch ex As Exception
            WriteLog("Error updating customer " & customer.customerName & ": " & ex.Message)
            Exit Sub
        End Try

        Dim respList = wresp.ResponseList
        Dim resp As IResponse = wresp.ResponseList.GetAt(0)
        Dim custRet = CType(resp.Detail, ICustomerRet)

        ' The add result pairs the server's temporary Id with the ListID that QB assigned, so the
        ' feedback carries both. editSequence is the one returned by the add.
        Dim updateItem As New UpdateItem
        With updateItem
            .updateType = "add"
            .tempID = customer.Id
            .id = custRet.ListID.GetValue
            .editSequence = custRet.EditSequence.GetValue
        End With

        cusUpdateItems.Add(updateItem)

    End Sub

    ''' <summary>
    ''' Posts every queued result to updateFeedback in one JSON array. The queue is cleared only on
    ''' a 204 No Content reply; any other status or exception leaves it intact for the next attempt.
    ''' </summary>
    Private Sub portalFeedback()

        mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.TransitConnectionVariant, Brushes.Blue, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, "Updating Record IDs...", Brushes.Black)

        Dim jsonResult As String = JsonConvert.SerializeObject(cusUpdateItems)
        ' Content length is taken from the UTF-8 bytes, which matches StreamWriter's default
        ' encoding, so non-ASCII names do not mis-size the body.
        Dim jsonResultBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(jsonResult)
        Dim url As String = syncAPIEndpoint & "updateFeedback?dataType=" & elementName
        Dim request As WebRequest
        request = WebRequest.Create(url)
        With request
            .Headers.Add("Authorization: " & sync_key)
            .Method = "POST"
            .ContentType = "application/json"
            .ContentLength = jsonResultBytes.Length
            .Timeout = 60000
        End With

        Dim status As Net.HttpStatusCode

        Try
            ' The body is written through the request stream; the Using block disposes the writer
            ' once it has been flushed and closed.
            Using streamWriter = New StreamWriter(request.GetRequestStream())
                streamWriter.Write(jsonResult)
                streamWriter.Flush()
                streamWriter.Close()
            End Using
            Dim postResponse As HttpWebResponse
            ' GetResponse throws WebException on error statuses, so the status is read from the
            ' exception's response as well. If the exception carries no response, reading its
            ' status throws, and the outer Catch reports that instead.
            Try
                postResponse = request.GetResponse()
                status = postResponse.StatusCode
            Catch ex As WebException
                postResponse = CType(ex.Response, HttpWebResponse)
                status = postResponse.StatusCode
            End Try
            postResponse.Close()
            request = Nothing
            ' Only 204 counts as success. Any other status, including a 200, is shown in red and
            ' leaves the queue uncleared.
            If status <> Net.HttpStatusCode.NoContent Then
                mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.TransitConnectionVariant, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, status.ToString, Brushes.Red)
                WriteLog("updateFeedback Error: " & status.ToString)
                Exit Sub
            End If
        Catch ex As Exception
            mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.TransitConnectionVariant, Brushes.Blue, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, ex.Message, Brushes.Red)
            WriteLog("updateFeedback Error: " & ex.Message)
            request = Nothing
            Exit Sub
        End Try

        ' The count is logged before the queue is emptied, and then MotherShipPing is called.
        WriteLog("Customer updateFeedback success: " & cusUpdateItems.Count & " records.")
        cusUpdateItems.Clear()
        MotherShipPing()

        mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.TransitConnectionVariant, Brushes.Blue, Visibility.Hidden)
        mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Hidden, "", Brushes.Black)

    End Sub

    ''' <summary>
    ''' Asks the API which customers need balance updates, reads Balance and TotalBalance for those
    ''' ListIDs from QB, and posts them back under the current syncJob. The ping timer is off for
    ''' the whole run, and the QB poll timer is off while QB is being queried. Each handled exit
    ''' turns back on whichever timer was turned off.
    ''' </summary>
    Public Sub syncBalUpdate()

        mainWin.setPingTimer(False, 20)

        Dim statusText = "Getting balance update queue..."
        mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.ClipboardArrowLeftOutline, Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, statusText, Brushes.Black)
        WriteLog(statusText)

        ' Relies on syncJob having been set by an earlier sync. Its jobId is used both to fetch
        ' the queue and to post the results.
        WriteLog("jobID: " & syncJob.jobId)

        ' GET with the sync key and a 50-second limit. An error here restores only the ping timer,
        ' because the poll timer has not been stopped yet.
        Dim api_url As String = syncAPIEndpoint & "SyncBalanceUpdate?jobId=" & syncJob.jobId
        Dim request As WebRequest
        request = WebRequest.Create(api_url)
        With request
            .Headers.Add("Authorization: " & sync_key)
            .Method = "Get"
            .Timeout = 50000
        End With
        Dim rawresp As String
        Try
            Using response As WebResponse = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
                rawresp = reader.ReadToEnd()
            End Using
            request = Nothing
        Catch ex As Exception
            WriteLog("Error!!!")
            mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.ClipboardArrowLeftOutline, Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, ex.Message, Brushes.Red)
            mainWin.setVisPrg(mainWin.cusPrg, Visibility.Hidden)
            request = Nothing
            WriteLog("Error retrieving balance update queue: " & ex.Message)
            'turn back on ping timer
            mainWin.setPingTimer(True, 20)
            Exit Sub
        End Try

        ' The body must be a JSON array of ListID strings. An empty array skips QB entirely.
        Dim accountsToSync As List(Of String) = JsonConvert.DeserializeObject(Of List(Of String))(rawresp)

        If accountsToSync.Count > 0 Then

            mainWin.setQBPollTimer(False)
            mainWin.setVisPrg(mainWin.cusPrg, Visibility.Visible)

            statusText = "Getting balances from QB..."
            mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.GoogleCirclesCommunities, Brushes.Green, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, statusText, Brushes.Black)
            WriteLog(statusText)

            Dim msgset As IMsgSetRequest
            Dim wresp As IMsgSetResponse
            Dim resp As IResponse
            Dim xmlresp As String

            msgset = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
            msgset.Attributes.OnError = ENRqOnError.roeContinue

            Dim CustomerQ = msgset.AppendCustomerQueryRq
            With CustomerQ
                ' All requested ListIDs go into a single query, so one request returns every
                ' balance. IncludeRetElementList trims each customer to ListID, Balance and
                ' TotalBalance.
                For Each acct In accountsToSync
                    .ORCustomerListQuery.ListIDList.Add(acct)
                Next
                .IncludeRetElementList.Add("ListID")
                .IncludeRetElementList.Add("Balance")
                .IncludeRetElementList.Add("TotalBalance")
            End With

            Dim strResults As String = ""
            Dim recordCount As Integer = 0
            Dim jsonSizeKB As Integer = 0

            Dim updateItems As New List(Of BalUpdate)
            Dim updateItem As BalUpdate

            'do query...
            Try
                wresp = SessionManager.DoRequests(msgset)
                If wresp.ResponseList.GetAt(0).StatusCode <> 0 And wresp.ResponseList.GetAt(0).StatusSeverity = "Error" Or wresp.ResponseList.GetAt(0).StatusCode = 500 Then
                    WriteLog("Error: " + wresp.ResponseList.GetAt(0).StatusMessage)
                    mainWin.setVisBtn(mainWin.btnCusSetLastSync, Visibility.Visible)
                    mainWin.setVisPrg(mainWin.cusPrg, Visibility.Hidden)
                    'enable some controls on main form
                    If singleSync Then
                        mainWin.enableSyncControls()
                    End If
                    'restart auto sync timer if enabled
                    If singleSync And blnAutoSyncEnabled Then
                        mainWin.resetAutoSync()
                    End If
                    mainWin.setPingTimer(True, 20)
                    mainWin.setQBPollTimer(True)
                    Exit Sub
                End If

                xmlresp = wresp.ToXMLString
                resp = wresp.ResponseList.GetAt(0)

                Dim custRetList = CType(resp.Detail, ICustomerRetList)
                Try
                    ' Same count fallback as elsewhere. A Count that cannot be read leaves
                    ' recordCount at 0, and nothing is uploaded.
                    recordCount = custRetList.Count
                Catch ex As Exception
                End Try

                If recordCount > 0 Then
                    Dim i As Integer
                    Dim cust As ICustomerRet
                    ' Each returned customer becomes one BalUpdate. Balance is read as a value,
                    ' while TotalBalance is read as its string form.
                    For i = 0 To custRetList.Count - 1
                        cust = custRetList.GetAt(i)
                        updateItem = New BalUpdate
                        With updateItem
                            .recordId = cust.ListID.GetValue
                            .balance = cust.Balance.GetValue
                            .totalBalance = cust.TotalBalance.GetAsString
                        End With
                        updateItems.Add(updateItem)
                    Next

                    ' Unlike the customer sync, the upload is the serialized BalUpdate list, not
                    ' the raw QB response. Its size follows the same rounded-kilobyte rule, where
                    ' 2560 bytes reports 2.
                    strResults = JsonConvert.SerializeObject(updateItems, Newtonsoft.Json.Formatting.None)
                    jsonSizeKB = Math.Round((Text.Encoding.ASCII.GetByteCount(strResults) / 1024), 0)
                    WriteLog("Serialized " & recordCount & " balance update records, " & jsonSizeKB & " kilobytes.")
                Else
                    WriteLog("No records found")
                End If

                mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.GoogleCirclesCommunities, Brushes.Green, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, "", Brushes.Black)
            Catch ex As Exception
                WriteLog("Error: " + ex.Message)
                mainWin.setVisPrg(mainWin.cusPrg, Visibility.Hidden)
                mainWin.setPingTimer(True, 20)
                mainWin.setQBPollTimer(True)
                Exit Sub
            End Try

            ' The poll timer comes back as soon as QB reading is done, before the upload starts.
            mainWin.setQBPollTimer(True)

            If recordCount > 0 Then

                Dim statusText2 = "Uploading data..."
                mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.TransitConnectionVariant, Brushes.Green, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, statusText2, Brushes.Gray)

                ' Posts to the same endpoint the queue came from, through uploadData, with the job
                ' ID and size.
                Dim url As String = syncAPIEndpoint & "SyncBalanceUpdate?jobId=" & syncJob.jobId & "&dataSize=" & jsonSizeKB
                Dim uploadResults As Galdetec.Data.App.PostResult = uploadData(url, strResults, "Balance Updates")
                ' A failed upload is shown and logged, but the method still runs the cleanup
                ' below. That cleanup hides the status text again and re-enables the ping timer.
                If uploadResults.success = False Then
                    mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.TransitConnectionVariant, Brushes.Blue, Visibility.Hidden)
                    mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Visible, uploadResults.httpStatusResult, Brushes.Red)
                    WriteLog(uploadResults.errors)
                End If

            End If

        Else

            ' The server queue was empty, so QB is not queried and nothing is uploaded.
            WriteLog("No records returned.")

        End If

        mainWin.setVisPrg(mainWin.cusPrg, Visibility.Hidden)
        mainWin.setMDIconAttr(mainWin.cusProcIcon, MaterialDesignThemes.Wpf.PackIconKind.TransitConnectionVariant, Brushes.Blue, Visibility.Hidden)
        mainWin.setTextBlockAttr(mainWin.cusProcStatusText, Visibility.Hidden, "", Brushes.Black)

        'turn back on ping timer
        mainWin.setPingTimer(True, 20)

    End Sub

End Module
End Namespace
