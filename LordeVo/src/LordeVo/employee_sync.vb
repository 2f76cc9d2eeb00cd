' Moves employee records in both directions between QuickBooks Desktop, reached through QBFC
' session requests, and a sync web API, while reporting progress in the main window. Outbound,
' sync_employees asks QuickBooks in one round trip for active employees modified since the last
' recorded sync and for employees deleted since then. It turns the whole response XML into JSON
' and uploads it with record counts. Inbound, inboundSync downloads pending changes and routes
' each one to employeeAdd or employeeUpdate, which append the QuickBooks ListID and EditSequence
' to the shared empUpdateItems list. portalFeedback then posts that list back and empties it only
' after the API answers 204.
Imports Newtonsoft.Json
Imports Galdetec.Data.Integrations.Accounting.QBD.Sync
Imports Galdetec.Data.Integrations.Accounting.QBD
Imports System.Net
Imports System.Text
Imports System.Windows
Imports System.Windows.Media

Namespace LordeVo
Module employee_sync
    ''' <summary>
    ''' Results of inbound adds and edits, kept across calls at module level. Because it is cleared
    ''' only after a successful feedback post, items from a failed post stay here and are sent again
    ''' with the next batch.
    ''' </summary>
    Private empUpdateItems As New List(Of UpdateItem)
    ''' <summary>
    ''' Key used to look up this module's inbound add and update counts in dataElements.
    ''' </summary>
    Private elementName As String = "emp"
    ''' <summary>
    ''' Outbound sync. The last_sync value for syncName sets the start of the query window. When
    ''' nothing changed, the new time is recorded directly. Otherwise the data is uploaded and the
    ''' sync time is passed to the API in the URL.
    ''' </summary>
    Public Sub sync_employees()
        ' Key into last_sync, also passed to setSyncTime when nothing changed.
        Dim syncName As String = "last_sync_emp"

        mainWin.setVisPrg(mainWin.empPrg, Visibility.Visible)

        Dim msg As String = "Employees: Getting changes from QB..."

        mainWin.setMDIconAttr(mainWin.empProcIcon, MaterialDesignThemes.Wpf.PackIconKind.AccountBoxMultiple, Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.empProcStatusText, Visibility.Visible, msg, Brushes.Gray)

        WriteLog(msg, False)

        Dim newLastSyncDate As DateTime
        Dim fromModifiedDate As DateTime
        ' Lower bound for the query window, used on a first run and as the floor after the overlap
        ' below.
        fromModifiedDate = DateTime.Parse("1980-01-01 00:00:00")

        Dim modOrigSyncTime As DateTime = fromModifiedDate

        If last_sync.ContainsKey(syncName) Then
            newLastSyncDate = last_sync.Item(syncName)
            ' Moves the window back 10 seconds so records changed around the moment of the
            ' previous sync are fetched again rather than missed. A stored time T is queried from
            ' T minus 10 seconds, so a few records may be sent twice.
            newLastSyncDate = DateAdd(DateInterval.Second, -10, newLastSyncDate)

            If newLastSyncDate < fromModifiedDate Then
                newLastSyncDate = fromModifiedDate
            End If

        Else
            ' First run: stores the floor value so the key exists, and queries from the floor,
            ' which exports every active employee.
            last_sync.Add(syncName, modOrigSyncTime)
            newLastSyncDate = fromModifiedDate
        End If

        'current time in unix time
        Dim unixnow = UnixTime(Now())

        'Set the message set request object to hold our request
        Dim msgs As QBFC14Lib.IMsgSetRequest = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        ' With roeContinue the deleted-list request still runs if the employee query fails,
        ' although only the first response's status is checked below.
        msgs.Attributes.OnError = QBFC14Lib.ENRqOnError.roeContinue

        Dim empRq As QBFC14Lib.IEmployeeQuery
        empRq = msgs.AppendEmployeeQueryRq

        Dim listDeleteRq As QBFC14Lib.IListDeletedQuery
        listDeleteRq = msgs.AppendListDeletedQueryRq

        With empRq
            .ORListQuery.ListFilter.ActiveStatus.SetValue(QBFC14Lib.ENActiveStatus.asActiveOnly)
            ' Only active employees modified on or after the window start are returned.
            .ORListQuery.ListFilter.FromModifiedDate.SetValue(newLastSyncDate, False)
        End With

        With listDeleteRq
            .ListDelTypeList.Add(QBFC14Lib.ENListDelType.ldtEmployee)
            ' The deleted-list query uses the same window start, so deletions and edits cover the
            ' same period.
            .DeletedDateRangeFilter.FromDeletedDate.SetValue(newLastSyncDate, False)
        End With

        ' Only the local references are released; the requests stay appended to msgs.
        empRq = Nothing
        listDeleteRq = Nothing

        'dump the request in XML format to a string
        Dim xmlRq As String = msgs.ToXMLString()

        'flag and counters for posting the converted json to the API data service,
        'for setting UI elements and logging
        Dim dataCount As Integer = 0
        Dim itemCount As Integer = 0
        Dim delCount As Integer = 0
        Dim jsonData As String = ""
        Dim dataSize As Integer = 0

        Try
            'send the request to QuickBooks 
            Dim msgSetResponse As QBFC14Lib.IMsgSetResponse
            ' Both requests go in one round trip. Responses come back in the order they were
            ' appended: index 0 holds employees and index 1 holds deletions.
            msgSetResponse = SessionManager.DoRequests(msgs)

            ' Aborts only on a nonzero status with Error severity, or on status 500. A nonzero
            ' status with any other severity falls through, so a query that found nothing does not
            ' stop the sync.
            If (msgSetResponse.ResponseList.GetAt(0).StatusCode <> 0 And msgSetResponse.ResponseList.GetAt(0).StatusSeverity = "Error") Or msgSetResponse.ResponseList.GetAt(0).StatusCode = 500 Then
                WriteLog("Error: " + msgSetResponse.ResponseList.GetAt(0).StatusMessage, False)

                ' On this early exit the window is not advanced. The set-last-sync button is
                ' shown, and in single-sync mode the controls and auto sync are restored.
                mainWin.setVisBtn(mainWin.btnEmpSetLastSync, Visibility.Visible)
                mainWin.setVisPrg(mainWin.empPrg, Visibility.Hidden)

                If singleSync = True Then
                    mainWin.enableSyncControls()
                End If

                If singleSync = True And blnAutoSyncEnabled = True Then
                    mainWin.resetAutoSync()
                End If

                Exit Sub
            End If

            Dim rsXML As String = msgSetResponse.ToXMLString()
            Dim response As QBFC14Lib.IResponse = msgSetResponse.ResponseList.GetAt(0)
            Dim empRs As QBFC14Lib.IEmployeeRetList
            empRs = response.Detail

            Try
                ' If reading Count fails, for example when Detail holds no list, the error is
                ' swallowed and dataCount stays 0.
                dataCount = empRs.Count
            Catch ex As Exception
            End Try

            ' Second response, from the deleted-list query.
            Dim response1 As QBFC14Lib.IResponse = msgSetResponse.ResponseList.GetAt(1)
            Dim deleteRs As QBFC14Lib.IListDeletedRetList
            deleteRs = response1.Detail

            Try
                delCount = deleteRs.Count
            Catch ex As Exception
            End Try

            ' For example, 3 modified employees and 2 deletions give itemCount 5, so the upload
            ' branch runs.
            itemCount = dataCount + delCount

            If itemCount > 0 Then
                Dim doc As New Xml.XmlDocument
                doc.LoadXml(rsXML)
                ' The whole message-set response, employees and deletions together, becomes one
                ' unindented JSON string.
                jsonData = JsonConvert.SerializeXmlNode(doc, Formatting.None)

                If dataCount > 0 Then
                    ' Size in kilobytes with banker's rounding. For example, 2,560 bytes gives
                    ' 2.5, which rounds to 2. When only deletions were found this is skipped, so
                    ' dataSize is sent as 0.
                    dataSize = Math.Round(Encoding.ASCII.GetByteCount(jsonData) / 1024, 0)
                    WriteLog("Serialized " & dataCount & " employee records, " & dataSize & " kilobytes.", False)
                Else
                    WriteLog("Serialized " & delCount & " deleted records.", False)
                End If

            Else
                WriteLog("No records found", False)

            End If

            mainWin.setMDIconAttr(mainWin.empProcIcon, MaterialDesignThemes.Wpf.PackIconKind.AccountBoxMultiple, Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.empProcStatusText, Visibility.Visible, "", Brushes.Black)

        Catch e As Exception
            WriteLog("Error: " + e.Message, False)
            mainWin.setVisBtn(mainWin.btnEmpSetLastSync, Visibility.Visible)
            mainWin.setVisPrg(mainWin.empPrg, Visibility.Hidden)

            If singleSync = True Then
                mainWin.enableSyncControls()
            End If

            If singleSync = True And blnAutoSyncEnabled = True Then
                mainWin.resetAutoSync()
            End If

            Exit Sub
        End Try

        ' If anything was found it is uploaded. Otherwise the sync time is recorded straight away.
        If itemCount > 0 Then

            Dim uploadMsgText As String
            Dim uploadMsgVis As Visibility

            ' With deletions only, the pending badge is hidden and the status shows deletion
            ' processing.
            If dataCount > 0 Then
                uploadMsgText = "Uploading data..."
                uploadMsgVis = Visibility.Visible
            Else
                uploadMsgText = "Processing deletes..."
                uploadMsgVis = Visibility.Hidden
            End If

            ' Adds to a job total shared with the other sync modules. Deletions are not counted.
            syncJobTotRecords = syncJobTotRecords + dataCount

            mainWin.setQBPendingBadge(mainWin.badgeEmpMods, uploadMsgVis, dataCount)


            If singleSync = True Then
                ' In single-sync mode this module creates its own job. Otherwise it uses the
                ' syncJob already set elsewhere.
                syncJob = getNewSync("emp")
            End If

            newSyncStarted = False

            mainWin.setMDIconAttr(mainWin.empProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Green, Visibility.Visible)
            mainWin.setTextBlockAttr(mainWin.empProcStatusText, Visibility.Visible, uploadMsgText, Brushes.Gray)

            ' unixnow was captured before the QuickBooks request, so the sync time sent never
            ' falls after the query window closed.
            Dim apiEndpoint As String = syncAPIEndpoint + "qbEmployees?jobId=" + syncJob.jobId + "&isSingle=" + singleSync.ToString() + "&dataSize=" + dataSize.ToString() + "&lastSync=" + unixnow.ToString() + "&recordCount=" + dataCount.ToString() + "&delCount=" + delCount.ToString()
            Dim uploadResponse = uploadData(apiEndpoint, jsonData, "Employees")

            ' A failed upload shows the HTTP status text in red and logs the errors. No new sync
            ' time is recorded locally.
            If uploadResponse.success = False Then
                mainWin.setMDIconAttr(mainWin.empProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.empProcStatusText, Visibility.Visible, uploadResponse.httpStatusResult, Brushes.Red)
                WriteLog(uploadResponse.errors, False)
            Else

                If singleSync = True Then
                    ' A single sync starts server-side processing of its own job right after the
                    ' upload succeeds.
                    startJobProcessing(syncJob.jobId)
                End If

                mainWin.setCardBackground(mainWin.cardEmp, True)
                mainWin.setQBPendingBadge(mainWin.badgeEmpMods, uploadMsgVis, dataCount)

                mainWin.setMDIconAttr(mainWin.empProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CheckCircle, Brushes.DarkGreen, Visibility.Visible)
                mainWin.setTextBlockAttr(mainWin.empProcStatusText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)

            End If

        Else
            newSyncStarted = False
            ' Nothing changed, so unixnow is stored as the new sync time for syncName without any
            ' upload.
            Call setSyncTime(syncName, unixnow, Visibility.Hidden)

            If singleSync = True Then

                mainWin.setVisBtn(mainWin.btnCancelSyncJob, Visibility.Hidden)

                mainWin.enableSyncControls()

                ' Auto sync is restarted only if its timer has stopped.
                If blnAutoSyncEnabled = True And mainWin.autoSyncTimer.IsEnabled = False Then
                    mainWin.resetAutoSync()
                End If

                mainWin.setTextBlockAttr(mainWin.txtNextSync, Visibility.Hidden, "Sync In Progress", Brushes.Red)
            Else
                mainWin.setQBPendingBadge(mainWin.badgeEmpMods, Visibility.Hidden, dataCount)

                mainWin.setMDIconAttr(mainWin.empProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.empProcStatusText, Visibility.Visible, "", Brushes.Red)
                mainWin.setVisPrg(mainWin.empPrg, Visibility.Hidden)
            End If

        End If

        ' Every path that reaches the end hides the progress bar. The early exits hide it
        ' themselves.
        Call mainWin.setVisPrg(mainWin.empPrg, Visibility.Hidden)
    End Sub

    ''' <summary>
    ''' Inbound sync. It runs only when dataElements reports pending employee adds or updates from
    ''' the API.
    ''' </summary>
    Public Sub inboundSync()
        If Not (dataElements.Item(elementName).inboundAdds > 0 Or dataElements.Item(elementName).inboundUpdates > 0) Then Exit Sub

        mainWin.setVisPrg(mainWin.empPrg, Visibility.Visible)
        Dim msg As String = "Fetching Employees..."
        WriteLog(msg, False)

        mainWin.setMDIconAttr(mainWin.empProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudDownload, Brushes.Green, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.empProcStatusText, Visibility.Visible, msg, Brushes.Black)

        Dim getRequest = System.Net.WebRequest.Create(syncAPIEndpoint + "qbEmployees")

        With getRequest
            ' The sync key is sent as the Authorization header, and the request fails after 10
            ' seconds.
            .Headers.Add("Authorization: " + sync_key)
            .Method = "Get"
            .Timeout = 10000
        End With

        Dim jsonResponse As String

        Try
            ' Using disposes the reader and the response even when reading fails.
            Using objResponse As System.Net.WebResponse = getRequest.GetResponse, objReader As New System.IO.StreamReader(objResponse.GetResponseStream)
                jsonResponse = objReader.ReadToEnd
            End Using
            getRequest = Nothing
        Catch e As Exception
            ' If the download fails, nothing is written to QuickBooks. The error is shown in red
            ' and logged.
            mainWin.setMDIconAttr(mainWin.empProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudDownload, Brushes.Green, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.empProcStatusText, Visibility.Visible, e.Message, Brushes.Red)
            mainWin.setVisPrg(mainWin.empPrg, Visibility.Hidden)
            getRequest = Nothing
            WriteLog("Error retrieving employees: " + e.Message, False)
            Exit Sub
        End Try

        mainWin.setMDIconAttr(mainWin.empProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Update, Brushes.DarkGreen, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.empProcStatusText, Visibility.Visible, "Updating QuickBooks...", Brushes.Black)

        Dim data As IEnumerable(Of Employee)
        ' The body is expected to be a JSON array of Employee objects.
        data = JsonConvert.DeserializeObject(Of IEnumerable(Of Employee))(jsonResponse)

        For Each emp As Employee In data
            ' The added flag decides between creating a new employee and editing an existing one.
            ' Each helper logs and returns on the QuickBooks errors it catches.
            If emp.added = True Then
                employeeAdd(emp)
            Else
                employeeUpdate(emp)
            End If
        Next
        mainWin.setMDIconAttr(mainWin.empProcIcon, MaterialDesignThemes.Wpf.PackIconKind.Update, Brushes.DarkGreen, Visibility.Hidden)
        mainWin.setTextBlockAttr(mainWin.empProcStatusText, Visibility.Hidden, "", Brushes.Black)

        ' Feedback is posted only when the list holds something, including items left over from an
        ' earlier failed post.
        If empUpdateItems.Count > 0 Then
            portalFeedback()
        End If

        mainWin.setVisPrg(mainWin.empPrg, Visibility.Hidden)
    End Sub

    ''' <summary>
    ''' Two round trips: one to read the employee's current EditSequence by ListID, then a modify
    ''' request that must carry it. qbXML rejects a modify whose EditSequence is stale.
    ''' </summary>
    Private Sub employeeUpdate(ByVal emp As Employee)
        'Set the message set request object to hold our request
        Dim msgs As QBFC14Lib.IMsgSetRequest = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        Dim msgSetResponse As QBFC14Lib.IMsgSetResponse

        Dim empRq As QBFC14Lib.IEmployeeQuery
        empRq = msgs.AppendEmployeeQueryRq

        Dim empResponses As QBFC14Lib.IResponseList
        Dim empResponse As QBFC14Lib.IResponse
        Dim empRs As QBFC14Lib.IEmployeeRetList
        Dim empRet As QBFC14Lib.IEmployeeRet
        Dim editSequence As String
        Dim empModRq As QBFC14Lib.IEmployeeMod
        Dim updItem As UpdateItem

        With empRq
            .ORListQuery.ListIDList.Add(emp.id)
            ' Only EditSequence is requested back, which keeps the lookup response small.
            .IncludeRetElementList.Add("EditSequence")
        End With

        Try
            'lookup employee record by listid to capture getting the editSequence 
            msgSetResponse = SessionManager.DoRequests(msgs)

            If (msgSetResponse.ResponseList.GetAt(0).StatusCode <> 0 And msgSetResponse.ResponseList.GetAt(0).StatusSeverity = "Error") Or msgSetResponse.ResponseList.GetAt(0).StatusCode = 500 Then
                WriteLog("Error updating employee: " + emp.employeeName + ": " + msgSetResponse.ResponseList.GetAt(0).StatusMessage, False)
                Exit Sub
            End If
        Catch e As Exception
            WriteLog("Error updating employee " + emp.employeeName + ": " + e.Message, False)
            Exit Sub
        End Try

        empResponses = msgSetResponse.ResponseList
        empResponse = msgSetResponse.ResponseList.GetAt(0)
        empRs = empResponse.Detail
        ' Takes the first employee returned for the ListID.
        empRet = empRs.GetAt(0)
        editSequence = empRet.EditSequence.GetValue()
        empRet = Nothing
        empResponse = Nothing
        empResponses = Nothing

        ' The same message set is reused, so after clearing it sends only the modify request.
        Call msgs.ClearRequests()

        empModRq = msgs.AppendEmployeeModRq

        With empModRq
            .ListID.SetValue(emp.id)
            .EditSequence.SetValue(editSequence)
            .Name.SetValue(emp.employeeName)
            .FirstName.SetValue(emp.firstName)
            .MiddleName.SetValue(emp.middleName)
            .LastName.SetValue(emp.lastName)

            .PrintAs.SetValue(emp.printAs)
            .Phone.SetValue(emp.phone)
            .Email.SetValue(emp.email)

            .EmployeeAddress.Addr1.SetValue(emp.address1)
            .EmployeeAddress.Addr2.SetValue(emp.address2)
            .EmployeeAddress.City.SetValue(emp.city)

            ' State is set only when it is non-empty. The other fields are always sent, unlike
            ' employeeAdd, which always sends State.
            If emp.state <> "" Then
                .EmployeeAddress.State.SetValue(emp.state)
            End If

            .EmployeeAddress.PostalCode.SetValue(emp.postalCode)

        End With

        'exec the request here

        Try
            'send the request to QuickBooks 
            msgSetResponse = SessionManager.DoRequests(msgs)

            If (msgSetResponse.ResponseList.GetAt(0).StatusCode <> 0 And msgSetResponse.ResponseList.GetAt(0).StatusSeverity = "Error") Or msgSetResponse.ResponseList.GetAt(0).StatusCode = 500 Then
                WriteLog("Error updating employee: " + emp.employeeName + ": " + msgSetResponse.ResponseList.GetAt(0).StatusMessage, False)
                Exit Sub
            End If
        Catch e As Exception
            WriteLog("Error updating employee " + emp.employeeName + ": " + e.Message, False)
            Exit Sub
        End Try

        empResponses = msgSetResponse.ResponseList
        empResponse = msgSetResponse.ResponseList.GetAt(0)
        empRet = empResponse.Detail
        updItem = New UpdateItem

        With updItem
            ' The record already exists, so tempID and id are the same ListID. The new
            ' EditSequence lets the portal make its next edit.
            .updateType = "change"
            .tempID = emp.id
            .id = emp.id
            .editSequence = empRet.EditSequence.GetValue()
        End With

        empUpdateItems.Add(updItem)
    End Sub

    ''' <summary>
    ''' Creates the employee in one request. QuickBooks assigns the ListID, and it is paired with
    ''' the portal's temporary id so the portal can map its record.
    ''' </summary>
    Private Sub employeeAdd(ByVal emp As Employee)
        'Set the message set request object to hold our request
        Dim msgs As QBFC14Lib.IMsgSetRequest = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)
        Dim msgSetResponse As QBFC14Lib.IMsgSetResponse
        Dim empRq As QBFC14Lib.IEmployeeAdd
        empRq = msgs.AppendEmployeeAddRq

        Dim empResponses As QBFC14Lib.IResponseList
        Dim empResponse As QBFC14Lib.IResponse
        Dim empRet As QBFC14Lib.IEmployeeRet
        Dim updItem As UpdateItem

        With empRq
            .Name.SetValue(emp.employeeName)
            .FirstName.SetValue(emp.firstName)
            .MiddleName.SetValue(emp.middleName)
            .LastName.SetValue(emp.lastName)

            .PrintAs.SetValue(emp.printAs)
            .Phone.SetValue(emp.phone)
            .Email.SetValue(emp.email)

            .EmployeeAddress.Addr1.SetValue(emp.address1)
            .EmployeeAddress.Addr2.SetValue(emp.address2)
            .EmployeeAddress.City.SetValue(emp.city)
            .EmployeeAddress.State.SetValue(emp.state)
            .EmployeeAddress.PostalCode.SetValue(emp.postalCode)
        End With

        'exec the request here

        Try
            'send the request to QuickBooks 
            msgSetResponse = SessionManager.DoRequests(msgs)

            If (msgSetResponse.ResponseList.GetAt(0).StatusCode <> 0 And msgSetResponse.ResponseList.GetAt(0).StatusSeverity = "Error") Or msgSetResponse.ResponseList.GetAt(0).StatusCode = 500 Then
                WriteLog("Error adding employee: " + emp.employeeName + ": " + msgSetResponse.ResponseList.GetAt(0).StatusMessage, False)
                Exit Sub
            End If
        Catch e As Exception
            WriteLog("Error adding employee " + emp.employeeName + ": " + e.Message, False)
            Exit Sub
        End Try

        empResponses = msgSetResponse.ResponseList
        empResponse = msgSetResponse.ResponseList.GetAt(0)
        empRet = empResponse.Detail
        updItem = New UpdateItem

        With updItem
            .updateType = "add"
            .tempID = emp.id
            ' The ListID assigned by QuickBooks replaces the temporary id the portal sent.
            .id = empRet.ListID.GetValue()
            .editSequence = empRet.EditSequence.GetValue()
        End With

        empUpdateItems.Add(updItem)
    End Sub

    ''' <summary>
    ''' Posts the collected ListID and EditSequence pairs to the updateFeedback endpoint and clears
    ''' the list only after a 204 reply.
    ''' </summary>
    Private Sub portalFeedback()

        mainWin.setMDIconAttr(mainWin.empProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Blue, Visibility.Visible)
        mainWin.setTextBlockAttr(mainWin.empProcStatusText, Visibility.Visible, "Updating Record IDs...", Brushes.Black)

        Dim jsonData As String = JsonConvert.SerializeObject(empUpdateItems)
        ' ContentLength must be the UTF-8 byte count, not the character count. For example, "é" is
        ' one character but two bytes.
        Dim byteArray() As Byte = Text.Encoding.UTF8.GetBytes(jsonData)

        Dim reportStatus As HttpStatusCode

        Dim postRequest = System.Net.WebRequest.Create(syncAPIEndpoint + "updateFeedback?dataType=emp")

        With postRequest
            .Headers.Add("Authorization: " + sync_key)
            .Method = "POST"
            .ContentType = "application/json"
            .ContentLength = byteArray.Length
            .Timeout = 10000
        End With

        Try
            Using reqStream As System.IO.Stream = postRequest.GetRequestStream()
                reqStream.Write(byteArray, 0, byteArray.Length)
                reqStream.Close()
            End Using
            Dim response As HttpWebResponse = Nothing
            Try
                response = postRequest.GetResponse
                reportStatus = response.StatusCode
            Catch ex As System.Net.WebException
                ' An HTTP error status is read from the exception's response. A failure with no
                ' response, such as a timeout, is passed on to the outer Catch.
                If ex.Response Is Nothing Then Throw
                response = CType(ex.Response, HttpWebResponse)
                reportStatus = response.StatusCode
            End Try

            ' Both branches above leave response set, so it can be closed here.
            response.Close()
            postRequest = Nothing

            ' Only 204 No Content counts as success. Any other status, even 200, is shown as an
            ' error and the list is kept for the next attempt.
            If reportStatus <> HttpStatusCode.NoContent Then
                mainWin.setMDIconAttr(mainWin.empProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
                mainWin.setTextBlockAttr(mainWin.empProcStatusText, Visibility.Visible, reportStatus.ToString(), Brushes.Red)
                WriteLog("updateFeedback Error: " + reportStatus.ToString(), False)
                Exit Sub
            End If

        Catch e As Exception
            mainWin.setMDIconAttr(mainWin.empProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
            mainWin.setTextBlockAttr(mainWin.empProcStatusText, Visibility.Visible, e.Message, Brushes.Red)
            WriteLog("updateFeedback Error: " + e.Message, False)
            postRequest = Nothing
            Exit Sub
        End Try

        WriteLog("Employee updateFeedback success: " & empUpdateItems.Count & " records.", False)

        ' Emptied only here, so a failed post leaves every item to be sent again next time.
        empUpdateItems.Clear()

        checkConnection.MotherShipPing()

        mainWin.setMDIconAttr(mainWin.empProcIcon, MaterialDesignThemes.Wpf.PackIconKind.CloudUpload, Brushes.Blue, Visibility.Hidden)
        mainWin.setTextBlockAttr(mainWin.empProcStatusText, Visibility.Hidden, "", Brushes.Black)
    End Sub
End Module
End Namespace
