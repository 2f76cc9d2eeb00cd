Imports Galdetec.Data.Integrations.Accounting.QBD.Sync
Imports Galdetec.Data.App
Imports Newtonsoft.Json
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Windows
Imports System.Windows.Media

Namespace LordeVo
''' <summary>
''' State shared by the main window and the sync modules: the sync key, the portal and QuickBooks
''' connection state, the data elements and the current sync job, the log, and the portal calls
''' that manage a sync job and its uploads. Members are used qualified (syncMain.x) and
''' unqualified alike.
''' </summary>
Module syncMain
    Public mainWin As MainWindow

    'Portal
    ''' <summary>
    ''' REST base of the sync service. It ends with the path separator, because resource names are
    ''' appended directly.
    ''' </summary>
    Public syncAPIEndpoint As String = "https://api.ledgersync.example/qbsync/"
    Public sync_key As String = ""
    Public Authenticated As Boolean
    Public auth_message As String = ""
    Public account_id As String = ""
    Public validAccount As Boolean
    Public accountInvalidMessage As String = ""
    Public syncConnected As Boolean
    Public qbSyncServiceActive As Boolean
    Public qbSyncServicePaused As Boolean
    Public qbSyncServiceMessage As String = ""
    Public qbSyncInstallerFile As String = ""
    Public qbSyncCurrentServerVersion As String = ""
    Public qbSyncCurrentServerVersionDate As Date
    Public qbSyncMinVersion As String = ""
    Public qbSyncStableServerVersion As String = ""
    Public qbSyncPausedTitle As String = ""
    Public qbSyncPausedContent As String = ""
    ''' <summary>
    ''' How many months back a transaction type starts on its first sync. The check-in replaces it.
    ''' </summary>
    Public data_months As Int16 = 24

    'Sync state
    Public dataElements As Dictionary(Of String, DataElement) = newDataElements()
    Public last_sync As New Dictionary(Of String, Date)
    Public syncSchedules As New List(Of SyncSchedule)
    Public qbdCompanyName As String = ""
    Public singleSync As Boolean
    Public newSyncStarted As Boolean
    Public syncJob As SyncJob
    Public syncJobTotRecords As Integer
    Public blnAutoSyncEnabled As Boolean
    Public blnNeedsBalUpdate As Boolean
    Public syncState As String = "idle"
    Public initCompleted As Boolean
    Public blnTest As Boolean = False
    Public blnIsBeta As Boolean = False
    Public appVersion As Version = Reflection.Assembly.GetExecutingAssembly().GetName().Version

    'QuickBooks
    ''' <summary>
    ''' SessionManager serves the syncs; SessionManager3 serves the connection poller, so a poll
    ''' never ends a sync's session.
    ''' </summary>
    Public SessionManager As New QBFC14Lib.QBSessionManager
    Public SessionManager3 As New QBFC14Lib.QBSessionManager
    Public QBXMLMajorVersion As Short = 6
    Public QBXMLMinorVersion As Short = 0
    Public QBXMLV As String = "6.0"
    Public maxQBXMLVSupported As Short = 13
    ''' <summary>
    ''' Records per QuickBooks query page; each page is one upload.
    ''' </summary>
    Public maxQBRecCount As Integer = 500
    Public QBCS As String = ""
    Public QBConnected As Boolean

    Private appDataPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "QuadeTo Sync")
    Private syncLogWriter As LogWriter
    Private logLock As New Object

    ''' <summary>
    ''' The 18 synced types in card order. Types the check-in switches on or off per account start
    ''' disabled until the first check-in.
    ''' </summary>
    Private Function newDataElements() As Dictionary(Of String, DataElement)
        Dim elements As New Dictionary(Of String, DataElement)
        Dim add = Sub(name As String, description As String, plural As String, isTransaction As Boolean, hasInbound As Boolean, setByCheckIn As Boolean)
                      elements.Add(name, New DataElement With {.name = name, .description = description, .descriptionPlural = plural,
                          .isTransaction = isTransaction, .hasInbound = hasInbound, .isEnabled = Not setByCheckIn})
                  End Sub
        add("act", "Account", "Accounts", False, False, False)
        add("ctp", "Customer Type", "Customer Types", False, False, False)
        add("cus", "Customer", "Customers", False, True, True)
        add("emp", "Employee", "Employees", False, True, True)
        add("ven", "Vendor", "Vendors", False, True, False)
        add("itm", "Item", "Items", False, False, False)
        add("cls", "Class", "Classes", False, False, False)
        add("pmd", "Payment Method", "Payment Methods", False, False, False)
        add("trm", "Payment Term", "Payment Terms", False, False, False)
        add("tax", "Tax Code", "Tax Codes", False, False, False)
        add("inv", "Invoice", "Invoices", True, True, True)
        add("sal", "Sales Receipt", "Sales Receipts", True, False, True)
        add("ord", "Sales Order", "Sales Orders", True, False, True)
        add("pay", "Payment", "Payments", True, True, True)
        add("crd", "Credit Memo", "Credit Memos", True, True, True)
        add("chk", "Check", "Checks", True, True, False)
        add("bil", "Bill", "Bills", True, False, True)
        add("jrn", "Journal Entry", "Journal Entries", True, False, True)
        Return elements
    End Function

    ''' <summary>
    ''' Every line goes to the daily log file. Unless silent, it is also shown in the window's live
    ''' log.
    ''' </summary>
    Public Sub WriteLog(ByVal strMessage As String, Optional ByVal silent As Boolean = False)
        SyncLock logLock
            If syncLogWriter Is Nothing Then
                Try
                    Directory.CreateDirectory(appDataPath)
                Catch ex As Exception
                End Try
                syncLogWriter = New LogWriter(appDataPath)
            End If
            syncLogWriter.WriteLog(strMessage)
        End SyncLock
        If Not silent And mainWin IsNot Nothing Then mainWin.addLiveLogItem(strMessage)
    End Sub

    'Sync key, kept in My.Settings
    Public Sub getSyncKey()
        sync_key = My.Settings.sync_key
    End Sub

    Public Sub cmdSaveKey()
        My.Settings.sync_key = sync_key
        My.Settings.Save()
        WriteLog("Sync key saved.", True)
    End Sub

    'QuickBooks connections
    Public Sub openQBConnections()
        Try
            SessionManager.OpenConnection2("", "QuadeTo", QBFC14Lib.ENConnectionType.ctLocalQBD)
            SessionManager3.OpenConnection2("", "QuadeTo", QBFC14Lib.ENConnectionType.ctLocalQBD)
        Catch ex As Exception
            WriteLog("QuickBooks Connection Error: " & ex.Message)
        End Try
    End Sub

    Public Sub closeQBConnections()
        Try
            SessionManager.CloseConnection()
            SessionManager3.CloseConnection()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads the open company file's name through the poller's connection.
    ''' </summary>
    Public Sub getQBCompanyFileName()
        Try
            SessionManager3.BeginSession("", QBFC14Lib.ENOpenMode.omDontCare)
            qbdCompanyName = SessionManager3.GetCurrentCompanyFileName()
            SessionManager3.EndSession()
            mainWin.setCurrCompanyFileLabel(qbdCompanyName)
        Catch ex As Exception
            WriteLog("QuickBooks company file: " & ex.Message, True)
        End Try
    End Sub

    'Time helpers: the portal keeps times as UTC Unix seconds.
    Public Function UnixTime(ByVal localDate As Date) As Integer
        Return CInt((localDate.ToUniversalTime() - New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds)
    End Function

    Public Function UTCToLocalDate(ByVal unixSeconds As Integer) As Date
        Return New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(unixSeconds).ToLocalTime()
    End Function

    ''' <summary>
    ''' "cus" becomes "Cus", the middle part of control names such as btnCusSync.
    ''' </summary>
    Public Function capElement(ByVal element As String) As String
        Return UCase(Left(element, 1)) & Mid(element, 2)
    End Function

    ''' <summary>
    ''' Shows the failure and maintenance cards and enables the controls from the QuickBooks,
    ''' portal, account and service state. Sync controls are only disabled here; the check-in
    ''' enables them once no job runs. Cards wait for the start-up checks to finish.
    ''' </summary>
    Public Sub checkAppState()
        If mainWin Is Nothing Then Exit Sub
        Dim portalUp As Boolean = Authenticated And syncConnected
        If initCompleted Then
            If QBConnected Then mainWin.hideCardQBConnectFail() Else mainWin.showCardQBConnectFail()
            If portalUp Then mainWin.hideCardPortalConnectFail() Else mainWin.showCardPortalConnectFail()
            If qbSyncServicePaused Then mainWin.showCardPortalMaint() Else mainWin.hideCardPortalMaint()
            If QBConnected And portalUp And Not qbSyncServicePaused Then
                mainWin.disableErrorDisplay()
            Else
                mainWin.enableErrorDisplay()
            End If
        End If
        If Authenticated And Not validAccount Then mainWin.SetSyncStatusContent(accountInvalidMessage)
        If QBConnected And portalUp And validAccount And qbSyncServiceActive And Not qbSyncServicePaused Then
            mainWin.enablePrimaryControls()
        Else
            mainWin.disablePrimaryControls()
            mainWin.disableSyncControls()
        End If
    End Sub

    ''' <summary>
    ''' Shows the update notice when the service offers a newer version than this one, as required
    ''' when this one is below the minimum.
    ''' </summary>
    Public Sub checkForNewVersion()
        Dim current As Version = Nothing
        Dim minimum As Version = Nothing
        Version.TryParse(qbSyncCurrentServerVersion, current)
        Version.TryParse(qbSyncMinVersion, minimum)
        If minimum IsNot Nothing AndAlso appVersion < minimum Then
            mainWin.setTextBlockAttr(mainWin.updateAvailable, Visibility.Visible, "Update required: version " & qbSyncCurrentServerVersion, Brushes.Red)
            mainWin.setVisBtn(mainWin.btnUpdateVersion, Visibility.Visible)
        ElseIf current IsNot Nothing AndAlso appVersion < current Then
            mainWin.setTextBlockAttr(mainWin.updateAvailable, Visibility.Visible, "Version " & qbSyncCurrentServerVersion & " available", Brushes.Green)
            mainWin.setVisBtn(mainWin.btnUpdateVersion, Visibility.Visible)
        Else
            mainWin.setTextBlockAttr(mainWin.updateAvailable, Visibility.Collapsed, "", Brushes.Green)
            mainWin.setVisBtn(mainWin.btnUpdateVersion, Visibility.Collapsed)
        End If
    End Sub

    Public Sub updateWindowTitle()
        Dim title As String = "QuadeTo Sync " & appVersion.ToString(3)
        If blnIsBeta Then title &= " (Beta)"
        If qbdCompanyName <> "" Then title &= " - " & qbdCompanyName
        mainWin.setWindowTitle(title)
    End Sub

    'Sync jobs on the portal
    ''' <summary>
    ''' Opens a new sync job for element ("all" for a full sync). On failure the job has no id, so
    ''' the uploads that follow fail and report it.
    ''' </summary>
    Public Function getNewSync(ByVal element As String) As SyncJob
        newSyncStarted = True
        Dim request As WebRequest = WebRequest.Create(syncAPIEndpoint & "syncJobs?element=" & element & "&isSingle=" & singleSync)
        With request
            .Headers.Add("Authorization: " & sync_key)
            .Method = "POST"
            .ContentLength = 0
            .Timeout = 10000
        End With
        Dim response As String
        Try
            Using resp As WebResponse = request.GetResponse, reader As New StreamReader(resp.GetResponseStream)
                response = reader.ReadToEnd
            End Using
            request = Nothing
        Catch ex As Exception
            request = Nothing
            WriteLog("Error creating sync job: " & ex.Message)
            Return New SyncJob
        End Try
        Dim job As SyncJob = JsonConvert.DeserializeObject(Of SyncJob)(response)
        WriteLog("Sync job " & job.jobId & " started.", True)
        Return job
    End Function

    ''' <summary>
    ''' Tells the portal that every upload of the job has arrived, with the job's record total.
    ''' </summary>
    Public Sub startJobProcessing(ByVal jobId As String)
        Dim request As WebRequest = WebRequest.Create(syncAPIEndpoint & "syncJobs/process?jobId=" & jobId & "&totRecords=" & syncJobTotRecords)
        With request
            .Headers.Add("Authorization: " & sync_key)
            .Method = "PUT"
            .ContentLength = 0
            .Timeout = 10000
        End With
        Try
            request.GetResponse.Close()
            request = Nothing
            WriteLog("Sync job submitted for processing: " & syncJobTotRecords & " records.")
        Catch ex As Exception
            request = Nothing
            WriteLog("Error starting job processing: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Cancels the job on the portal and drops its local upload queue.
    ''' </summary>
    Public Sub deleteSyncJob(ByVal jobId As String, Optional ByVal silent As Boolean = False)
        Dim request As WebRequest = WebRequest.Create(syncAPIEndpoint & "syncJobs?jobId=" & jobId)
        With request
            .Headers.Add("Authorization: " & sync_key)
            .Method = "DELETE"
            .Timeout = 10000
        End With
        Try
            request.GetResponse.Close()
            request = Nothing
            WriteLog("Sync job cancelled.", silent)
        Catch ex As Exception
            request = Nothing
            WriteLog("Error cancelling sync job: " & ex.Message, silent)
        End Try
        Try
            If Directory.Exists(queuePath(jobId)) Then Directory.Delete(queuePath(jobId), True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Posts JSON to url. Any 2xx status is a success; label names the data in the log.
    ''' </summary>
    Public Function uploadData(ByVal url As String, ByVal jsonData As String, ByVal label As String) As PostResult
        Dim reqResult As New PostResult
        Dim postData = Encoding.UTF8.GetBytes(jsonData)
        Dim StatusResult As HttpStatusCode
        Dim request As WebRequest = WebRequest.Create(url)
        With request
            .Headers.Add("Authorization: " & sync_key)
            .Method = "POST"
            .ContentType = "application/json"
            .ContentLength = postData.Length
            .Timeout = 120000
        End With
        Try
            Using requestStream As Stream = request.GetRequestStream()
                requestStream.Write(postData, 0, postData.Length)
            End Using
            Try
                Dim WebResponse As HttpWebResponse = CType(request.GetResponse, HttpWebResponse)
                StatusResult = WebResponse.StatusCode
                WebResponse.Close()
            Catch ex As WebException
                ' An error status arrives as an exception; with no response at all the outer
                ' handler reports it.
                StatusResult = CType(ex.Response, HttpWebResponse).StatusCode
                ex.Response.Close()
            End Try
            request = Nothing
            reqResult.httpStatusResult = StatusResult.ToString
            reqResult.success = CInt(StatusResult) >= 200 And CInt(StatusResult) < 300
            If reqResult.success Then
                reqResult.errors = ""
                WriteLog("Uploaded " & label & ".")
            Else
                reqResult.errors = "Error uploading " & label & ": " & StatusResult.ToString
            End If
        Catch ex As Exception
            request = Nothing
            reqResult.success = False
            reqResult.httpStatusResult = StatusResult.ToString
            reqResult.errors = "Error uploading " & label & ": " & ex.Message
        End Try
        Return reqResult
    End Function

    Private Function queuePath(ByVal jobId As String) As String
        Return Path.Combine(appDataPath, "queue", jobId)
    End Function

    ''' <summary>
    ''' Keeps one batch of a job's data on disk until uploadDataFromLocalQueue sends it. Batches of
    ''' an element are numbered in the order they are saved; the name also carries the record count.
    ''' </summary>
    Public Sub saveDataLocal(ByVal jobId As String, ByVal element As String, ByVal jsonData As String, ByVal startRec As Integer, ByVal recCount As Integer)
        Dim folder As String = queuePath(jobId)
        Directory.CreateDirectory(folder)
        Dim batchNo As Integer = Directory.GetFiles(folder, element & "_*.json").Length
        File.WriteAllText(Path.Combine(folder, element & "_" & batchNo.ToString("00000") & "_" & startRec & "_" & recCount & ".json"), jsonData)
    End Sub

    ''' <summary>
    ''' Uploads an element's saved batches in order, each to url with its size and record count
    ''' added, and deletes each batch once it is accepted. The first failure stops and is returned.
    ''' </summary>
    Public Function uploadDataFromLocalQueue(ByVal jobId As String, ByVal url As String, ByVal element As String, ByVal label As String) As PostResult
        Dim result As New PostResult With {.success = True, .errors = "", .httpStatusResult = ""}
        Dim folder As String = queuePath(jobId)
        If Not Directory.Exists(folder) Then Return result
        Dim batches() As String = Directory.GetFiles(folder, element & "_*.json")
        Array.Sort(batches)
        For Each batch In batches
            Dim nameParts() As String = Path.GetFileNameWithoutExtension(batch).Split("_"c)
            Dim jsonData As String = File.ReadAllText(batch)
            Dim dataSize As Integer = Math.Round(Encoding.ASCII.GetByteCount(jsonData) / 1024)
            result = uploadData(url & "&dataSize=" & dataSize & "&recordCount=" & nameParts(nameParts.Length - 1) & "&isDeletes=false", jsonData, label)
            If Not result.success Then Return result
            File.Delete(batch)
        Next
        Return result
    End Function
End Module
End Namespace
