' Moves vendor records between QuickBooks Desktop, reached through QBFC, and a sync API. sync
' reads the vendors changed or deleted since the last recorded sync time, converts the raw QBFC
' response XML to JSON and posts it under a sync job, updating the vendor card's progress bar,
' icon, status text and badge on syncMain.mainWin as it goes. inboundSync pulls pending vendors
' from the API and sends each one to vendorAdd or vendorUpdate. Those methods write to QuickBooks
' and queue the resulting IDs and edit sequences in the shared venUpdateItems list. portalFeedback
' then posts that list back to the API and empties it only when the post succeeds.
Imports Galdetec.Data.Integrations.Accounting.QBD.Sync
Imports Galdetec.Data.Integrations.Accounting.QBD
Imports Newtonsoft.Json
Imports System.Net
Imports System.Xml
Imports System.IO
Imports System.Windows
Imports System.Windows.Media
Imports QBFC14Lib

Namespace LordeVo
''' <summary>
''' Has only Shared members, so its state, including venUpdateItems, lasts for the whole process and
''' is shared by every caller.
''' </summary>
Public NotInheritable Class VendorSync

    ''' <summary>
    ''' Key into syncMain.dataElements and suffix of the last_sync entry, giving the key
    ''' "last_sync_ven"; the feedback endpoint repeats the same code as a literal.
    ''' </summary>
    Private Shared elementName As String = "ven"
    ''' <summary>
    ''' Collects add and change results across vendorAdd and vendorUpdate calls. Only a feedback
    ''' post answered with 204 clears it, so items from a failed post are sent again with the next
    ''' batch.
    ''' </summary>
    Private Shared venUpdateItems As New List(Of UpdateItem)

    ''' <summary>
    ''' Outbound pass that finds vendors modified or deleted in QuickBooks since the last sync and
    ''' uploads them. Every error path hides the progress bar and, for a single-element sync,
    ''' re-enables the sync controls before returning.
    ''' </summary>
    Public Shared Sub sync()
        Dim qbDataKey As String = "last_sync_" & elementName
        syncMain.mainWin.setVisPrg(syncMain.mainWin.venPrg, Visibility.Visible)

        Dim procMsg As String = "Vendors: Getting changes from QB..."
        syncMain.mainWin.setMDIconAttr(syncMain.mainWin.venProcIcon, MaterialDesignThemes.Wpf.PackIconKind.ArrowLeftRightBoldOutline, Brushes.Green, Visibility.Visible)
        syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.venProcStatusText, Visibility.Visible, procMsg, Brushes.Gray)
        syncMain.WriteLog(procMsg, False)

        Dim qbfc_query_start As DateTime
        Dim def_start_date As DateTime = DateTime.Parse("1980-01-01 00:00:00")
        Dim default_start_UTC As DateTime = def_start_date
        If syncMain.last_sync.ContainsKey(qbDataKey) Then
            qbfc_query_start = syncMain.last_sync.Item(qbDataKey)
            ' Moves the window start back by 10 seconds so changes stamped near the previous sync
            ' are read again rather than missed; a stored 12:00:05 gives 11:59:55. Records in that
            ' overlap are included in both uploads.
            qbfc_query_start = DateAdd(DateInterval.Second, -10, qbfc_query_start)
            ' Keeps the start from falling before the 1980 default, which can only happen for
            ' stored times within 10 seconds of it.
            If qbfc_query_start < def_start_date Then
                qbfc_query_start = def_start_date
            End If
        Else
            ' On the first run for this element, the 1980 default is recorded as its last sync
            ' and used as the window start.
            syncMain.last_sync.Add(qbDataKey, default_start_UTC)
            qbfc_query_start = default_start_UTC
        End If
        ' Taken before QuickBooks is queried, so anything modified during this pass lies after it
        ' and falls in the next window. It is the Integer from syncMain.UnixTime, unlike the
        ' DateTime window start.
        Dim thisSync As Integer = syncMain.UnixTime(Now)

        'qbfc
        Dim msgSetReq As IMsgSetRequest = syncMain.SessionManager.CreateMsgSetRequest("US", syncMain.QBXMLMajorVersion, syncMain.QBXMLMinorVersion)
        ' With roeContinue the deleted-list query still runs when the vendor query fails, and both
        ' responses come back from one DoRequests call.
        msgSetReq.Attributes.OnError = ENRqOnError.roeContinue

        ' Responses follow append order: index 0 is the vendor query and index 1 the deleted-list
        ' query, which is how they are read below.
        Dim vendorQ As IVendorQuery = msgSetReq.AppendVendorQueryRq
        Dim listDeletedQ As IListDeletedQuery = msgSetReq.AppendListDeletedQueryRq
        ' Only active vendors are returned, so a vendor made inactive in QuickBooks is left out of
        ' this upload.
        With vendorQ.ORVendorListQuery.VendorListFilter
            .ActiveStatus.SetValue(ENActiveStatus.asActiveOnly)
            .FromModifiedDate.SetValue(qbfc_query_start, False)
        End With

        With listDeletedQ
            .ListDelTypeList.Add(ENListDelType.ldtVendor)
            ' Deletions use the same window start, so edits and removals are read over one time
            ' range.
            .DeletedDateRangeFilter.FromDeletedDate.SetValue(qbfc_query_start, False)
        End With
        vendorQ = Nothing
        listDeletedQ = Nothing

        Dim qbfc_request As String = msgSetReq.ToXMLString
        Dim record_Count As Integer = 0
        Dim recordActive_Count As Integer = 0
        Dim recordDeleted_Count As Integer = 0
        Dim data_JSON As String = ""
        Dim data_JSON_Size As Integer = 0
        Try
            Dim msgSetResp As IMsgSetResponse = syncMain.SessionManager.DoRequests(msgSetReq)

            ' Only the vendor query's status is tested here. A nonzero code with Error severity,
            ' or code 500 at any severity, ends the pass; a nonzero code with another severity
            ' carries on.
            If (msgSetResp.ResponseList.GetAt(0).StatusCode <> 0 And msgSetResp.ResponseList.GetAt(0).StatusSeverity = "Error") Or msgSetResp.ResponseList.GetAt(0).StatusCode = 500 Then
                'process error
                syncMain.WriteLog("Error: " & msgSetResp.ResponseList.GetAt(0).StatusMessage, False)
                syncMain.mainWin.setVisPrg(syncMain.mainWin.venPrg, Visibility.Hidden)
                ' Controls are handed back only for a single-element sync, and the auto-sync timer
                ' is reset only when auto sync is also enabled.
                If syncMain.singleSync = True Then syncMain.mainWin.enableSyncControls()
                If syncMain.singleSync = True And syncMain.blnAutoSyncEnabled = True Then syncMain.mainWin.resetAutoSync()
                Exit Sub
            End If

            ' The whole response XML, holding both the vendor and the deleted-list results, is
            ' what gets serialized and uploaded, not the parsed lists.
            Dim qbfc_response As String = msgSetResp.ToXMLString()
            Dim qbDataResponse As IResponse = msgSetResp.ResponseList.GetAt(0)
            Dim qbDataRetList As IVendorRetList = qbDataResponse.Detail
            ' If Detail is Nothing, reading Count throws and the empty Catch leaves the count at
            ' 0, so an empty result counts as zero records.
            Try
                recordActive_Count = qbDataRetList.Count
            Catch ex As Exception

            End Try

            'get deleted items
            qbDataResponse = msgSetResp.ResponseList.GetAt(1)
            ' Index 1 is the deleted-list response; its count is read in the same guarded way.
            Dim qbDataDeletedRetList As IListDeletedRetList = qbDataResponse.Detail
            Try
                recordDeleted_Count = qbDataDeletedRetList.Count
            Catch ex As Exception

            End Try

            ' Deleted records add to the total, so a pass that finds only deletions still
            ' serializes and uploads.
            record_Count = recordActive_Count + recordDeleted_Count

            If record_Count > 0 Then
                'something found, do serialization
                Dim qbfcXML As New XmlDocument
                qbfcXML.LoadXml(qbfc_response)
                ' Json.NET turns the whole QBXML document into one unindented JSON string, with
                ' elements becoming properties and repeated elements becoming arrays.
                data_JSON = JsonConvert.SerializeXmlNode(qbfcXML, Newtonsoft.Json.Formatting.None)
                If recordActive_Count > 0 Then
                    ' Kilobytes of the ASCII byte count, rounded by Math.Round's default
                    ' round-half-to-even: 153,600 bytes gives 150, and 2,560 bytes (2.5) gives 2.
                    ' It stays 0 when only deletions were found, and that 0 is sent as dataSize.
                    data_JSON_Size = Math.Round(System.Text.Encoding.ASCII.GetByteCount(data_JSON) / 1024, 0)
                    syncMain.WriteLog("Serialized " & recordActive_Count & syncMain.dataElements.Item(elementName).description & " records, " & data_JSON_Size & " kilobytes.", False)
                Else
                    syncMain.WriteLog("Serialized " & recordDeleted_Count & syncMain.dataElements.Item(elementName).description & " records.", False)
                End If

            Else
                syncMain.WriteLog("No records found", False)
            End If

            syncMain.mainWin.setMDIconAttr(syncMain.mainWin.venProcIcon, MaterialDesignThemes.Wpf.PackIconKind.ArrowLeftRightBoldOutline, Brushes.Green, Visibility.Hidden)
            syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.venProcStatusText, Visibility.Visible, "", Brushes.Black)
        Catch ex As Exception
            syncMain.WriteLog("Error: " & ex.Message, False)
            syncMain.mainWin.setVisPrg(syncMain.mainWin.venPrg, Visibility.Hidden)
            If syncMain.singleSync = True Then syncMain.mainWin.enableSyncControls()
            If syncMain.singleSync = True And syncMain.blnAutoSyncEnabled = True Then syncMain.mainWin.resetAutoSync()
            Exit Sub
        End Try

        ' When records were found they are uploaded under a sync job. When nothing was found,
        ' thisSync is recorded locally and the card is reset.
        If record_Count > 0 Then
            'send to api
            Dim sendMsg As String
            Dim sendIconVis As Visibility
            If recordActive_Count > 0 Then
                sendMsg = "Uploading data..."
                sendIconVis = Visibility.Visible
            Else
                sendMsg = "Processing deletes..."
                sendIconVis = Visibility.Hidden
            End If
            ' Adds to the running total rather than setting it, so the total keeps growing across
            ' calls; nothing here resets it.
            syncMain.syncJobTotRecords += record_Count

            syncMain.mainWin.setQBPendingBadge(syncMain.mainWin.badgeVenMods, sendIconVis, recordActive_Count)
            ' A single-element sync creates its own job here. Otherwise the current
            ' syncMain.syncJob is reused, so it must already be set before sync is called.
            If syncMain.singleSync Then
                syncMain.syncJob = syncMain.getNewSync(elementName)
            End If
            syncMain.newSyncStarted = False
            syncMain.mainWin.setMDIconAttr(syncMain.mainWin.venProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudCheckOutline, Brushes.Green, Visibility.Visible)
            syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.venProcStatusText, Visibility.Visible, sendMsg, Brushes.Gray)
            ' The query string carries the job, the flags and the counts. isSingle is a Boolean
            ' joined in as True or False, and lastSync is thisSync. For example, 12 active and 3
            ' deleted records give recordCount=12&delCount=3, while record_Count is 15.
            Dim postEndpoint As String = syncMain.syncAPIEndpoint & "qbVendors" & "?jobId=" & syncMain.syncJob.jobId & "&isSingle=" & syncMain.singleSync & "&dataSize=" & data_JSON_Size & "&lastSync=" & thisSync & "&recordCount=" & recordActive_Count & "&delCount=" & recordDeleted_Count
            ' This branch does not call setSyncTime; the new window end reaches only the API, as
            ' lastSync.
            Dim uploadResult As Galdetec.Data.App.PostResult = syncMain.uploadData(postEndpoint, data_JSON, syncMain.dataElements.Item(elementName).descriptionPlural)

            ' On upload failure the HTTP status text is shown and the errors are logged. The job
            ' is not started and no local sync time is recorded.
            If uploadResult.success = False Then
                syncMain.mainWin.setMDIconAttr(syncMain.mainWin.venProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudCheckOutline, Brushes.Blue, Visibility.Hidden)
                syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.venProcStatusText, Visibility.Visible, uploadResult.httpStatusResult, Brushes.Red)
                syncMain.WriteLog(uploadResult.errors, False)
            Else
                'start the job if this is a single sync
                If syncMain.singleSync Then
                    ' Job processing starts here only for a single-element sync, and only after
                    ' the upload succeeded.
                    syncMain.startJobProcessing(syncMain.syncJob.jobId)
                End If

                syncMain.mainWin.setCardBackground(syncMain.mainWin.cardVen, True)
                syncMain.mainWin.setQBPendingBadge(syncMain.mainWin.badgeVenMods, Visibility.Visible, recordActive_Count)
                syncMain.mainWin.setMDIconAttr(syncMain.mainWin.venProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.DarkGreen, Visibility.Visible)
                syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.venProcStatusText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)
            End If


        Else
            syncMain.newSyncStarted = False
            ' Only when nothing changed is thisSync passed to setSyncTime under the last_sync_ven
            ' key.
            Call syncTimes.setSyncTime(qbDataKey, thisSync, Visibility.Hidden)
            If syncMain.singleSync = True Then
                'turn everything off
                syncMain.mainWin.setVisBtn(syncMain.mainWin.btnCancelSyncJob, Visibility.Hidden)
                syncMain.mainWin.enableSyncControls()
                ' The timer is reset only if auto sync is on and the timer is not already running,
                ' so a countdown that is running is left alone.
                If syncMain.blnAutoSyncEnabled = True And syncMain.mainWin.autoSyncTimer.IsEnabled = False Then
                    syncMain.mainWin.resetAutoSync()
                End If

                syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.txtNextSync, Visibility.Hidden, "Sync In Progress", Brushes.Red)
            Else
                'if doing all elements, reset and hide everything
                syncMain.mainWin.setQBPendingBadge(syncMain.mainWin.badgeVenMods, Visibility.Hidden, recordActive_Count)
                syncMain.mainWin.setMDIconAttr(syncMain.mainWin.venProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudCheckOutline, Brushes.Blue, Visibility.Hidden)
                syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.venProcStatusText, Visibility.Visible, "", Brushes.Red)
                syncMain.mainWin.setVisPrg(syncMain.mainWin.venPrg, Visibility.Hidden)
            End If

        End If
        ' Reached on both the upload path and the no-change path; the early error exits hide the
        ' bar themselves.
        syncMain.mainWin.setVisPrg(syncMain.mainWin.venPrg, Visibility.Hidden)
    End Sub

    ''' <summary>
    ''' Inbound pass that applies the vendor adds and updates pending on the API to QuickBooks, then
    ''' reports the results back. It does nothing, not even the API call, when dataElements shows
    ''' zero or fewer of both.
    ''' </summary>
    Public Shared Sub inboundSync()

        If syncMain.dataElements(elementName).inboundAdds <= 0 And syncMain.dataElements(elementName).inboundUpdates <= 0 Then
            'nothing to sync
            Exit Sub
        End If

        syncMain.mainWin.setVisPrg(syncMain.mainWin.venPrg, Visibility.Visible)

        Dim msg As String = "Fetching " & syncMain.dataElements(elementName).descriptionPlural & "..."
        syncMain.WriteLog(msg, False)
        syncMain.mainWin.setMDIconAttr(syncMain.mainWin.venProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudOutline, Brushes.Green, Visibility.Visible)
        syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.venProcStatusText, Visibility.Visible, msg, Brushes.Black)

        ' A plain GET on the same endpoint the upload posts to; the 10-second Timeout bounds the
        ' wait for the response.
        Dim apiRequest As WebRequest = WebRequest.Create(syncMain.syncAPIEndpoint & "qbVendors")
        Dim get_webResult As String
        Dim From_API As IEnumerable(Of Vendor)
        With apiRequest
            .Headers.Add("Authorization: " & syncMain.sync_key)
            .Method = "Get"
            .Timeout = 10000
        End With
        Try
            ' Both the response and the reader are disposed when the block ends. Any failure,
            ' including a timeout or an error status, lands in the Catch below and ends the pass.
            Using get_resp As WebResponse = apiRequest.GetResponse(), get_sr As New StreamReader(get_resp.GetResponseStream())
                get_webResult = get_sr.ReadToEnd()
            End Using
            apiRequest = Nothing
        Catch ex As Exception
            'api not responding
            syncMain.mainWin.setMDIconAttr(syncMain.mainWin.venProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudOutline, Brushes.Green, Visibility.Hidden)
            syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.venProcStatusText, Visibility.Visible, ex.Message, Brushes.Red)
            syncMain.mainWin.setVisPrg(syncMain.mainWin.venPrg, Visibility.Hidden)
            apiRequest = Nothing
            syncMain.WriteLog("Error retrieving " & syncMain.dataElements(elementName).descriptionPlural & ": " & ex.Message, False)
            Exit Sub
        End Try

        syncMain.mainWin.setMDIconAttr(syncMain.mainWin.venProcIcon, MaterialDesignThemes.Wpf.PackIconKind.DatabaseCogOutline, Brushes.DarkGreen, Visibility.Visible)
        syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.venProcStatusText, Visibility.Visible, "Updating QuickBooks...", Brushes.Black)
        ' Deserialization runs outside the Try, so malformed JSON raises to the caller instead of
        ' being shown on the vendor card.
        From_API = JsonConvert.DeserializeObject(Of IEnumerable(Of Vendor))(get_webResult)

        ' Each vendor's added flag chooses the path. A vendor that fails in QuickBooks is logged
        ' by the called method and skipped, and adds no feedback item.
        For Each ven As Vendor In From_API
            If ven.added Then
                vendorAdd(ven)
            Else
                vendorUpdate(ven)
            End If
        Next
        syncMain.mainWin.setMDIconAttr(syncMain.mainWin.venProcIcon, MaterialDesignThemes.Wpf.PackIconKind.DatabaseCogOutline, Brushes.DarkGreen, Visibility.Hidden)
        syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.venProcStatusText, Visibility.Hidden, "", Brushes.Black)

        'feedback to portal
        If venUpdateItems.Count > 0 Then
            ' Feedback is sent only when at least one add or change succeeded; items left over
            ' from an earlier failed post also count.
            portalFeedback()
        End If

        syncMain.mainWin.setVisPrg(syncMain.mainWin.venPrg, Visibility.Hidden)
    End Sub

    ''' <summary>
    ''' Updates an existing QuickBooks vendor in two round trips: it reads the current EditSequence,
    ''' then sends a VendorMod carrying it. QuickBooks rejects a mod with a stale EditSequence, so
    ''' the read must come first.
    ''' </summary>
    Private Shared Sub vendorUpdate(vendor As Vendor)
        Dim msgSetReq As IMsgSetRequest = syncMain.SessionManager.CreateMsgSetRequest("US", syncMain.QBXMLMajorVersion, syncMain.QBXMLMinorVersion)
        Dim msgSetResp As IMsgSetResponse
        Dim ven_Query As IVendorQuery = msgSetReq.AppendVendorQueryRq
        With ven_Query
            .ORVendorListQuery.ListIDList.Add(vendor.id)
            ' Limits the returned vendor to its EditSequence, the only value read from this
            ' response.
            .IncludeRetElementList.Add("EditSequence")
        End With
        Try
            msgSetResp = syncMain.SessionManager.DoRequests(msgSetReq)
            ' The 500 test catches that code at any severity. Any error logs the vendor name and
            ' returns before a mod is built.
            If (msgSetResp.ResponseList.GetAt(0).StatusCode <> 0 And msgSetResp.ResponseList.GetAt(0).StatusSeverity = "Error") Or msgSetResp.ResponseList.GetAt(0).StatusCode = 500 Then
                'process error
                syncMain.WriteLog("Error updating " & syncMain.dataElements(elementName).description & ": " & vendor.vendorName & ": " & msgSetResp.ResponseList.GetAt(0).StatusMessage, False)
                Exit Sub
            End If
        Catch ex As Exception
            syncMain.WriteLog("Error updating " & syncMain.dataElements(elementName).description & " " & vendor.vendorName & ": " & ex.Message, False)
            Exit Sub
        End Try

        Dim responseList As IResponseList = msgSetResp.ResponseList
        Dim response As IResponse = msgSetResp.ResponseList.GetAt(0)
        Dim qbRetList As IVendorRetList = response.Detail
        Dim qbRet As IVendorRet = qbRetList.GetAt(0)
        Dim qbEditSequence As String = qbRet.EditSequence.GetValue
        response = Nothing
        responseList = Nothing

        ' The same request set is reused, so clearing it removes the query; without this the query
        ' would run again ahead of the mod.
        msgSetReq.ClearRequests()

        Dim modVen As IVendorMod = msgSetReq.AppendVendorModRq
        With modVen
            .ListID.SetValue(vendor.id)
            .EditSequence.SetValue(qbEditSequence)

            ' Each field is set from the API record on every update, whether or not it changed.
            .Name.SetValue(vendor.vendorName)
            .CompanyName.SetValue(vendor.companyName)
            .FirstName.SetValue(vendor.firstName)
            .MiddleName.SetValue(vendor.middleName)
            .LastName.SetValue(vendor.lastName)
            .Phone.SetValue(vendor.phone)
            .Fax.SetValue(vendor.fax)
            .Email.SetValue(vendor.email)
            .IsVendorEligibleFor1099.SetValue(vendor.is1099)
            .VendorTaxIdent.SetValue(vendor.vendorTaxId)

            .VendorAddress.Addr1.SetValue(vendor.vendorAddress.address1)
            .VendorAddress.Addr2.SetValue(vendor.vendorAddress.address2)
            .VendorAddress.Addr3.SetValue(vendor.vendorAddress.address3)
            .VendorAddress.City.SetValue(vendor.vendorAddress.city)
            ' State is set only when non-empty. An empty state leaves the field out of the mod, so
            ' QuickBooks keeps its current value.
            If vendor.vendorAddress.state <> "" Then
                .VendorAddress.State.SetValue(vendor.vendorAddress.state)
            End If

            .VendorAddress.PostalCode.SetValue(vendor.vendorAddress.postalCode)

        End With
        Try
            msgSetResp = syncMain.SessionManager.DoRequests(msgSetReq)
            If (msgSetResp.ResponseList.GetAt(0).StatusCode <> 0 And msgSetResp.ResponseList.GetAt(0).StatusSeverity = "Error") Or msgSetResp.ResponseList.GetAt(0).StatusCode = 500 Then
                'process error
                syncMain.WriteLog("Error updating " & syncMain.dataElements(elementName).description & ": " & vendor.vendorName & ": " & msgSetResp.ResponseList.GetAt(0).StatusMessage, False)
                Exit Sub
            End If
        Catch ex As Exception
            syncMain.WriteLog("Error updating " & syncMain.dataElements(elementName).description & " " & vendor.vendorName & ": " & ex.Message, False)
            Exit Sub
        End Try

        responseList = msgSetResp.ResponseList
        response = msgSetResp.ResponseList.GetAt(0)
        ' For a mod, Detail is the changed vendor itself, not a list, so it is read directly as an
        ' IVendorRet.
        qbRet = response.Detail
        ' id and tempID are both the existing ListID, and editSequence is the new one QuickBooks
        ' returned after the change.
        Dim venUpdateItem As New UpdateItem
        With venUpdateItem
            .updateType = "change"
            .tempID = vendor.id
            .id = vendor.id
            .editSequence = qbRet.EditSequence.GetValue
        End With
        venUpdateItems.Add(venUpdateItem)

        qbRet = Nothing


    End Sub

    ''' <summary>
    ''' Creates a vendor in QuickBooks from an API record in one round trip. No EditSequence is
    ''' needed, and the fields are set as in vendorUpdate.
    ''' </summary>
    Private Shared Sub vendorAdd(vendor As Vendor)
        Dim msgSetReq As IMsgSetRequest = syncMain.SessionManager.CreateMsgSetRequest("US", syncMain.QBXMLMajorVersion, syncMain.QBXMLMinorVersion)
        Dim msgSetResp As IMsgSetResponse
        Dim addVen As IVendorAdd = msgSetReq.AppendVendorAddRq
        With addVen

            .Name.SetValue(vendor.vendorName)
            .CompanyName.SetValue(vendor.companyName)
            .FirstName.SetValue(vendor.firstName)
            .MiddleName.SetValue(vendor.middleName)
            .LastName.SetValue(vendor.lastName)
            .Phone.SetValue(vendor.phone)
            .Fax.SetValue(vendor.fax)
            .Email.SetValue(vendor.email)
            .IsVendorEligibleFor1099.SetValue(vendor.is1099)
            .VendorTaxIdent.SetValue(vendor.vendorTaxId)

            .VendorAddress.Addr1.SetValue(vendor.vendorAddress.address1)
            .VendorAddress.Addr2.SetValue(vendor.vendorAddress.address2)
            .VendorAddress.Addr3.SetValue(vendor.vendorAddress.address3)
            .VendorAddress.City.SetValue(vendor.vendorAddress.city)
            ' As in vendorUpdate, the state is sent only when it is non-empty.
            If vendor.vendorAddress.state <> "" Then
                .VendorAddress.State.SetValue(vendor.vendorAddress.state)
            End If

            .VendorAddress.PostalCode.SetValue(vendor.vendorAddress.postalCode)

        End With
        Try
            msgSetResp = syncMain.SessionManager.DoRequests(msgSetReq)
            If (msgSetResp.ResponseList.GetAt(0).StatusCode <> 0 And msgSetResp.ResponseList.GetAt(0).StatusSeverity = "Error") Or msgSetResp.ResponseList.GetAt(0).StatusCode = 500 Then
                'process error
                syncMain.WriteLog("Error adding " & syncMain.dataElements(elementName).description & ": " & vendor.vendorName & ": " & msgSetResp.ResponseList.GetAt(0).StatusMessage, False)
                Exit Sub
            End If
        Catch ex As Exception
            syncMain.WriteLog("Error adding " & syncMain.dataElements(elementName).description & " " & vendor.vendorName & ": " & ex.Message, False)
            Exit Sub
        End Try
        Dim responseList As IResponseList = msgSetResp.ResponseList
        Dim response As IResponse = msgSetResp.ResponseList.GetAt(0)
        ' For an add, Detail is the new vendor, which holds the ListID that QuickBooks assigned.
        Dim qbRet As IVendorRet = response.Detail

        Dim venUpdateItem As New UpdateItem
        With venUpdateItem
            .updateType = "add"
            .tempID = vendor.id
            ' tempID keeps the API's id for the record, and id carries the new ListID, so the
            ' feedback pairs the two.
            .id = qbRet.ListID.GetValue
            .editSequence = qbRet.EditSequence.GetValue
        End With
        venUpdateItems.Add(venUpdateItem)

    End Sub

    ''' <summary>
    ''' Posts the queued venUpdateItems as JSON to updateFeedback with dataType=ven. Only a 204 No
    ''' Content reply counts as success; the list is then cleared and checkConnection.MotherShipPing
    ''' is called.
    ''' </summary>
    Private Shared Sub portalFeedback()
        syncMain.mainWin.setMDIconAttr(syncMain.mainWin.venProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudCheckOutline, Brushes.Blue, Visibility.Visible)
        syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.venProcStatusText, Visibility.Visible, "Updating Record IDs...", Brushes.Black)
        Dim postData As String = JsonConvert.SerializeObject(venUpdateItems)
        Dim apiRequest As WebRequest
        ' ContentLength must be the UTF-8 byte count, not the string length: a name containing one
        ' é gains two bytes but only one character.
        Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(postData)
        apiRequest = WebRequest.Create(syncMain.syncAPIEndpoint & "updateFeedback?dataType=ven")
        Dim hwResp As HttpWebResponse
        Dim createStatus As HttpStatusCode
        With apiRequest
            .Headers.Add("Authorization: " & syncMain.sync_key)
            .Method = "POST"
            .ContentType = "application/json"
            .ContentLength = byteArray.Length
            .Timeout = 10000
        End With
        Try
            Using dataStream As IO.Stream = apiRequest.GetRequestStream
                dataStream.Write(byteArray, 0, byteArray.Length)
                dataStream.Close()
            End Using

            Try
                hwResp = CType(apiRequest.GetResponse, HttpWebResponse)
                createStatus = hwResp.StatusCode

            Catch exErr As Net.WebException
                ' HttpWebRequest raises a WebException for error statuses, so the status code is
                ' read from the exception's response. A failure without a response, such as a
                ' timeout, is passed on to the outer Catch.
                If exErr.Response Is Nothing Then Throw
                hwResp = CType(exErr.Response, HttpWebResponse)
                createStatus = hwResp.StatusCode

            End Try

            hwResp.Close()
            apiRequest = Nothing

            ' Any status other than 204, including 200, is reported as an error and leaves the
            ' items queued for the next post.
            If createStatus <> HttpStatusCode.NoContent Then
                syncMain.mainWin.setMDIconAttr(syncMain.mainWin.venProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudCheckOutline, Brushes.Blue, Visibility.Hidden)
                syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.venProcStatusText, Visibility.Visible, createStatus.ToString, Brushes.Red)
                syncMain.WriteLog("updateFeedback Error: " & createStatus.ToString, False)
                Exit Sub
            End If

        Catch ex As Exception
            syncMain.mainWin.setMDIconAttr(syncMain.mainWin.venProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudCheckOutline, Brushes.Blue, Visibility.Hidden)
            syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.venProcStatusText, Visibility.Visible, ex.Message, Brushes.Red)
            syncMain.WriteLog("updateFeedback Error: " & ex.Message, False)
            apiRequest = Nothing
            Exit Sub
        End Try
        syncMain.WriteLog(syncMain.dataElements.Item(elementName).description & " updateFeedback success: " & venUpdateItems.Count & " records.", False)
        ' Cleared only after a confirmed post, so nothing queued is dropped when a post fails.
        venUpdateItems.Clear()

        checkConnection.MotherShipPing()

        syncMain.mainWin.setMDIconAttr(syncMain.mainWin.venProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudCheckOutline, Brushes.Blue, Visibility.Hidden)
        syncMain.mainWin.setTextBlockAttr(syncMain.mainWin.venProcStatusText, Visibility.Hidden, "", Brushes.Black)
    End Sub

End Class
End Namespace
