' Checks a sync server over HTTP GET and copies what it reports into shared fields and the main
' window. Test_Login checks the sync key against the auth endpoint. qbSyncServActive reads the
' service status without sending a key. MotherShipPing is the full check-in: it passes Test_Login
' first, then calls checkIn and stores versions, status and inbound counts. It then updates the
' sync-job controls, turns each data element on or off, and reschedules the ping timer. The
' private helpers update one card per data element by building control names from the element's
' name.
Imports Galdetec.Data.Integrations.Accounting.QBD
Imports System.Net
Imports Newtonsoft.Json
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Windows.Media.Animation
Namespace LordeVo
Module checkConnection
    ''' <summary>
    ''' Returns True only when the auth response parses to an account with a non-empty Id. Both
    ''' failure paths reset Authenticated, syncConnected and the window's status, then set
    ''' auth_message. withFetchKey calls getSyncKey before the request; MotherShipPing passes False
    ''' because it calls getSyncKey itself when idle. verbosity only controls the progress log
    ''' lines; failures are always logged.
    ''' </summary>
    Public Function Test_Login(Optional ByVal withFetchKey As Boolean = True, Optional ByVal verbosity As Boolean = False) As Boolean
        If withFetchKey = True Then getSyncKey()
        If verbosity Then WriteLog("Testing Sync Key...")
        Dim request As WebRequest
        ' The key travels as a query parameter here, whereas the checkIn call sends it in an
        ' Authorization header.
        request = WebRequest.Create(syncAPIEndpoint & "auth?synckey=" & sync_key)
        With request
            .Method = "GET"
            ' Timeout is in milliseconds, so 10000 gives 10 seconds. A timeout makes GetResponse
            ' throw, which lands in the Catch below.
            .Timeout = 10000
        End With
        Dim response As String
        Try
            ' Using disposes both the response and the reader. For HTTP requests a non-success
            ' status also throws a WebException from GetResponse, so server errors take the same
            ' Catch path as network errors.
            Using resp As WebResponse = request.GetResponse, reader As New StreamReader(resp.GetResponseStream)
                response = reader.ReadToEnd
            End Using
            request = Nothing
        Catch ex As Exception
            request = Nothing
            Authenticated = False
            mainWin.hidePortalConnectBusy()
            mainWin.setPortalConnectStatus("Not Connected")
            mainWin.setQBSyncStatus("not active")
            syncConnected = False
            checkAppState()
            WriteLog("Sync Server Communication Error. (" & ex.Message)
            auth_message = "Sync Server Communication Error " & ex.Message
            Return False
        End Try
        Dim account As Galdetec.Data.App.Accounts.Account
        account = JsonConvert.DeserializeObject(Of Galdetec.Data.App.Accounts.Account)(response)
        ' VB string comparison treats Nothing as equal to "". A missing Id and an empty Id both
        ' take the invalid-key branch.
        If account.Id <> "" Then
            If verbosity Then WriteLog("Authentication test successful")
            ' Account validity is stored apart from Authenticated. A key can authenticate while
            ' the account reports an invalid status; callers must check validAccount for that.
            validAccount = account.validStatus
            accountInvalidMessage = account.invalidStatusMessage
            Authenticated = True
            account_id = account.Id
            Return True
        Else
            Authenticated = False
            mainWin.hidePortalConnectBusy()
            mainWin.setPortalConnectStatus("Not Connected")
            mainWin.setQBSyncStatus("not active")
            syncConnected = False
            checkAppState()
            WriteLog("Invalid Sync Key")
            auth_message = "Invalid Sync Key"
            ' Only the invalid-key branch opens the left flyout; a communication error returns
            ' without it.
            mainWin.ShowleftFlyout()
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns True whenever the service endpoint answers and parses, even if the service is
    ''' reported inactive or paused. It returns False only when the request fails. silent is passed
    ''' to every WriteLog call, and the busy indicator is hidden on both paths.
    ''' </summary>
    Public Function qbSyncServActive(Optional ByVal silent As Boolean = True) As Boolean
        mainWin.showPortalConnectBusy()
        If initCompleted = False Then
            WriteLog("Checking QB Sync Service...", silent)
            ' The one-second delay applies only when blnTest is set and initialization has not
            ' completed.
            If blnTest Then System.Threading.Thread.Sleep(1000)
        End If
        Dim request As WebRequest
        request = WebRequest.Create(syncAPIEndpoint & "service")
        With request
            .Method = "Get"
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
            mainWin.hidePortalConnectBusy()
            ' On a communication failure, both the paused and active flags are forced to False, so
            ' stale server values do not remain.
            qbSyncServicePaused = False
            qbSyncServiceActive = False
            qbSyncServiceMessage = "Error communicating with QB Sync service: " & ex.Message
            WriteLog(qbSyncServiceMessage, silent)
            mainWin.setQBSyncStatus("not active")
            mainWin.setPortalConnectStatus("not connected")
            syncConnected = False
            checkAppState()
            Return False
        End Try
        Dim qbSyncServ As Galdetec.Data.Integrations.Accounting.QBD.Sync.Service
        qbSyncServ = JsonConvert.DeserializeObject(Of Galdetec.Data.Integrations.Accounting.QBD.Sync.Service)(response)
        mainWin.hidePortalConnectBusy()
        qbSyncServiceActive = qbSyncServ.qbSyncActive
        qbSyncServiceMessage = qbSyncServ.qbSyncStatusMessage
        qbSyncCurrentServerVersion = qbSyncServ.currentServerVersion
        qbSyncCurrentServerVersionDate = qbSyncServ.currentServerReleaseDate
        qbSyncInstallerFile = qbSyncServ.currentInstallerFile
        ' Pause overrides the active flag. If the server reports qbSyncActive True and
        ' qbSyncPaused True, qbSyncServiceActive ends up False and the status shows "paused".
        If qbSyncServ.qbSyncPaused Then
            qbSyncServiceActive = False
            qbSyncServicePaused = True
            ' In the paused branch the title and content go straight to the window; the
            ' qbSyncPausedTitle and qbSyncPausedContent fields are only cleared, in the other
            ' branch.
            mainWin.setQBSyncPauseText(qbSyncServ.qbSyncPausedTitle, qbSyncServ.qbSyncPausedContent)
            mainWin.setQBSyncStatus("paused")
            WriteLog("Qb Sync Version (paused) " & qbSyncCurrentServerVersion & ", Published " & qbSyncCurrentServerVersionDate, silent)
        Else
            qbSyncServicePaused = False
            mainWin.setQBSyncPauseText("", "")
            qbSyncPausedTitle = ""
            qbSyncPausedContent = ""
            If qbSyncServiceActive Then
                mainWin.setQBSyncStatus("active")
                ' The active version is logged only before init completes, while the inactive
                ' version is logged on every call (subject to silent).
                If Not initCompleted Then WriteLog("Qb Sync Version (active) " & qbSyncCurrentServerVersion & ", Published " & qbSyncCurrentServerVersionDate, silent)
            Else
                mainWin.setQBSyncStatus("not active")
                WriteLog("Qb Sync Version (inactive) " & qbSyncCurrentServerVersion & ", Published " & qbSyncCurrentServerVersionDate, silent)
            End If
        End If
        ' Called after the server version fields above have been assigned, so it runs with this
        ' response's values in place.
        checkForNewVersion()
        mainWin.SetSyncStatusContent(qbSyncServiceMessage)
        Return True
    End Function
    ''' <summary>
    ''' Order matters. The key is fetched when idle, a missing or placeholder key exits, and
    ''' Test_Login(False) must pass. Only then is the ping timer stopped and the check-in made. The
    ''' timer is restarted on the check-in failure path and at the end of a successful check-in. The
    ''' early exits at the key and login checks leave the timer untouched.
    ''' </summary>
    Public Sub MotherShipPing()
        If syncState = "idle" Then getSyncKey()
        ' The literal "add key here" is treated the same as an empty key.
        If sync_key = "" Or sync_key = "add key here" Then Exit Sub
        If Test_Login(False) = False Then Exit Sub
        mainWin.setPingTimer(False)
        mainWin.getSyncSchedules()
        mainWin.purgeLiveLog()
        ' The check-in runs only when a key is present, syncState is "idle" and QBConnected is
        ' True. Otherwise the method skips straight to updateWindowTitle.
        If sync_key <> "" And syncState = "idle" And QBConnected = True Then
            mainWin.showPortalConnectBusy()
            If blnTest Then System.Threading.Thread.Sleep(300)
            Dim request As WebRequest
            ' The app version goes in the query string and the key goes in the Authorization
            ' header. Headers.Add accepts the single "Name: value" string form.
            request = WebRequest.Create(syncAPIEndpoint & "checkIn?version=" & appVersion.ToString)
            Dim response As String

            With request
                .Headers.Add("Authorization: " & sync_key)
                .Method = "Get"
                .Timeout = 10000
            End With
            Try
                Using resp As WebResponse = request.GetResponse, reader As New StreamReader(resp.GetResponseStream)
                    response = reader.ReadToEnd
                End Using
                request = Nothing
            Catch ex As Exception
                request = Nothing
                WriteLog("exception on checkin: " & ex.Message)
                mainWin.hidePortalConnectBusy()
                mainWin.setPortalConnectStatus("Not Connected")
                mainWin.setQBSyncStatus("not active")
                syncConnected = False
                checkAppState()
                ' Restarts the ping timer with its default interval, so a failed check-in is
                ' retried on the next tick.
                mainWin.setPingTimer(True)
                Exit Sub
            End Try
            Dim checkin As Galdetec.Data.Integrations.Accounting.QBD.Sync.CheckIn
            checkin = JsonConvert.DeserializeObject(Of Galdetec.Data.Integrations.Accounting.QBD.Sync.CheckIn)(response)
            syncConnected = True
            mainWin.hidePortalConnectBusy()
            mainWin.setPortalConnectStatus("connected")
            ' A non-empty company name X becomes the title "X Sync", or "X Sync (Beta)" when
            ' blnIsBeta is set. An empty name leaves the title unchanged.
            If blnIsBeta = False Then
                If Not checkin.companyName = "" Then mainWin.setAppTitleText(checkin.companyName & " Sync")
            Else
                If Not checkin.companyName = "" Then mainWin.setAppTitleText(checkin.companyName & " Sync (Beta)")
            End If
            qbSyncMinVersion = checkin.minSyncVersion
            qbSyncStableServerVersion = checkin.stableSyncVersion
            qbSyncServiceMessage = checkin.qbSyncStatusMessage
            qbSyncServiceActive = checkin.qbSyncActive
            qbSyncServicePaused = checkin.qbSyncPaused
            qbSyncInstallerFile = checkin.currentInstallerFile
            qbSyncCurrentServerVersion = checkin.currentServerVersion
            qbSyncCurrentServerVersionDate = checkin.currentServerReleaseDate
            data_months = checkin.data_months
            ' Reads inbound counts by late binding. An element named "cus" reads the checkin
            ' properties cusAddCount and cusUpdateCount. CheckIn must expose both properties for
            ' every element with hasInbound, because CallByName throws on a missing member and
            ' nothing here catches it.
            For Each element In dataElements
                If element.Value.hasInbound = True Then
                    With element.Value
                        .inboundAdds = CallByName(checkin, element.Value.name & "AddCount", CallType.Get)
                        .inboundUpdates = CallByName(checkin, element.Value.name & "UpdateCount", CallType.Get)
                    End With
                End If
            Next
            ' The badges are refreshed only after the inbound counts above are filled in.
            mainWin.SetPendingBadges()
            mainWin.SetSyncStatusContent(qbSyncServiceMessage)
            ' Applies the same rule as qbSyncServActive: a paused service is always treated as
            ' inactive, whatever qbSyncActive said.
            If qbSyncServicePaused Then
                qbSyncServiceActive = False
                mainWin.setQBSyncStatus("paused")
                mainWin.setQBSyncPauseText(checkin.qbSyncPausedTitle, checkin.qbSyncPausedContent)
            Else
                mainWin.setQBSyncPauseText("", "")
                If qbSyncServiceActive Then
                    mainWin.setQBSyncStatus("active")
                Else
                    mainWin.setQBSyncStatus("not active")
                End If
            End If
            checkForNewVersion()
            ' setVis stays Hidden unless the code below clears the pending state. It is later
            ' passed to setLastSyncData, so last-sync times are hidden while a job is running or a
            ' locally started sync is in flight.
            Dim setVis As Visibility = Visibility.Hidden
            ' There are three cases: no current job, a running job (dateEnded = 0), and an ended
            ' job. In the first and last cases, newSyncStarted True skips the reset, so a sync
            ' just launched locally is not cleared before the server reports it.
            If checkin.currentSyncJob Is Nothing Then
                If newSyncStarted = False Then
                    ' syncJob is cleared only here. In the ended-job branch it keeps the finished
                    ' job returned by the server.
                    syncJob = Nothing
                    mainWin.setVisBtn(mainWin.btnCancelSyncJob, Visibility.Hidden)
                    clearAllPendingSync()
                    mainWin.enableSyncControls()
                    setVis = Visibility.Visible
                    ' With auto-sync off, txtNextSync stays visible with empty text in this
                    ' branch. The ended-job branch hides it instead.
                    If blnAutoSyncEnabled = False Then mainWin.setTextBlockAttr(mainWin.txtNextSync, Visibility.Visible, "", New BrushConverter().ConvertFrom("#dee3e5"))
                    ' Auto-sync is reset only when its timer is not already enabled, so a running
                    ' countdown is left as it is.
                    If blnAutoSyncEnabled = True And mainWin.autoSyncTimer.IsEnabled = False Then mainWin.resetAutoSync()
                End If
            Else
                syncJob = checkin.currentSyncJob
                If syncJob.dateEnded = 0 Then
                    ' While a job runs, the auto-sync timers are paused and the sync controls
                    ' disabled. This stops a second job from being started during the current one.
                    If mainWin.autoSyncTimer.IsEnabled Then mainWin.pauseAutoSyncTimers()
                    mainWin.disableSyncControls()
                    mainWin.setVisBtn(mainWin.btnCancelSyncJob, Visibility.Visible)
                    If blnAutoSyncEnabled = False Then mainWin.setTextBlockAttr(mainWin.txtNextSync, Visibility.Visible, "Sync In Progress", Brushes.Red)
                    ' A single-element job updates only that element's card; any other job walks
                    ' every enabled element.
                    If syncJob.isSingle Then
                        updateJobMetricsSingle(syncJob.single_element)
                    Else
                        updateJobMetrics()
                    End If
                Else
                    If newSyncStarted = False Then
                        ' The flag is cleared before the work starts, so the balance update is
                        ' attempted once per time the flag is set, even if it fails. BeginSession,
                        ' the update and EndSession each have their own Try. EndSession is
                        ' therefore still attempted after a failed update, and a BeginSession
                        ' error is ignored silently.
                        If blnNeedsBalUpdate Then
                            blnNeedsBalUpdate = False
                            Try
                                SessionManager.BeginSession("", QBFC14Lib.ENOpenMode.omDontCare)
                            Catch ex As Exception
                            End Try
                            Try
                                customer_sync.syncBalUpdate()
                                WriteLog("Balance sync done.")
                            Catch ex As Exception
                                WriteLog(ex.Message)
                            End Try
                            Try
                                SessionManager.EndSession()
                            Catch ex As Exception
                                WriteLog(ex.Message)
                            End Try
                        End If
                        mainWin.setVisBtn(mainWin.btnCancelSyncJob, Visibility.Hidden)
                        clearAllPendingSync()
                        mainWin.enableSyncControls()
                        setVis = Visibility.Visible
                        If blnAutoSyncEnabled Then
                            If mainWin.autoSyncTimer.IsEnabled = False Then mainWin.resetAutoSync()
                        Else
                            mainWin.setTextBlockAttr(mainWin.txtNextSync, Visibility.Hidden, "", New BrushConverter().ConvertFrom("#dee3e5"))
                        End If
                    End If
                End If
            End If
            'setting data enabled options (inventory, banking, etc.)
            With checkin
                ' Nine similar blocks follow, one per data element key: cus, emp, pay, inv, sal,
                ' crd, jrn, ord, bil. The disabled case marks the element off, disables its sync
                ' and set-last-sync buttons, shows "Not enabled on this account" and hides the
                ' last-sync display. The enabled case restores the buttons and the label but does
                ' not set the display's visibility.
                If .syncCUS = False Then
                    dataElements("cus").isEnabled = False
                    mainWin.setEnabledBtn(mainWin.btnCusSync, False)
                    mainWin.setEnabledBtn(mainWin.btnCusSetLastSync, False)
                    mainWin.setTextBlockAttr(mainWin.cusLastSyncLabel, Visibility.Visible, "Not enabled on this account", Brushes.Gray)
                    mainWin.setVisTextBlock(mainWin.cusLastSyncDisplay, Visibility.Hidden)
                Else
                    dataElements("cus").isEnabled = True
                    mainWin.setEnabledBtn(mainWin.btnCusSync, True)
                    mainWin.setEnabledBtn(mainWin.btnCusSetLastSync, True)
                    mainWin.setTextBlockAttr(mainWin.cusLastSyncLabel, Visibility.Visible, "Last Sync:", Brushes.Gray)
                End If
                If .syncEMP = False Then
                    dataElements("emp").isEnabled = False
                    mainWin.setEnabledBtn(mainWin.btnEmpSync, False)
                    mainWin.setEnabledBtn(mainWin.btnEmpSetLastSync, False)
                    mainWin.setTextBlockAttr(mainWin.empLastSyncLabel, Visibility.Visible, "Not enabled on this account", Brushes.Gray)
                    mainWin.setVisTextBlock(mainWin.empLastSyncDisplay, Visibility.Hidden)
                Else
                    dataElements("emp").isEnabled = True
                    mainWin.setEnabledBtn(mainWin.btnEmpSync, True)
                    mainWin.setEnabledBtn(mainWin.btnEmpSetLastSync, True)
                    mainWin.setTextBlockAttr(mainWin.empLastSyncLabel, Visibility.Visible, "Last Sync:", Brushes.Gray)
                End If
                If .syncPAY = False Then
                    dataElements("pay").isEnabled = False
                    mainWin.setEnabledBtn(mainWin.btnPaySync, False)
                    mainWin.setEnabledBtn(mainWin.btnPaySetLastSync, False)
                    mainWin.setTextBlockAttr(mainWin.payLastSyncLabel, Visibility.Visible, "Not enabled on this account", Brushes.Gray)
                    mainWin.setVisTextBlock(mainWin.payLastSyncDisplay, Visibility.Hidden)
                Else
                    dataElements("pay").isEnabled = True
                    mainWin.setEnabledBtn(mainWin.btnPaySync, True)
                    mainWin.setEnabledBtn(mainWin.btnPaySetLastSync, True)
                    mainWin.setTextBlockAttr(mainWin.payLastSyncLabel, Visibility.Visible, "Last Sync:", Brushes.Gray)
                End If
                If .syncINV = False Then
                    dataElements("inv").isEnabled = False
                    mainWin.setEnabledBtn(mainWin.btnInvSync, False)
                    mainWin.setEnabledBtn(mainWin.btnInvSetLastSync, False)
                    mainWin.setTextBlockAttr(mainWin.invLastSyncLabel, Visibility.Visible, "Not enabled on this account", Brushes.Gray)
                    mainWin.setVisTextBlock(mainWin.invLastSyncDisplay, Visibility.Hidden)
                Else
                    dataElements("inv").isEnabled = True
                    mainWin.setEnabledBtn(mainWin.btnInvSync, True)
                    mainWin.setEnabledBtn(mainWin.btnInvSetLastSync, True)
                    mainWin.setTextBlockAttr(mainWin.invLastSyncLabel, Visibility.Visible, "Last Sync:", Brushes.Gray)
                End If
                If .syncSAL = False Then
                    dataElements("sal").isEnabled = False
                    mainWin.setEnabledBtn(mainWin.btnSalSync, False)
                    mainWin.setEnabledBtn(mainWin.btnSalSetLastSync, False)
                    mainWin.setTextBlockAttr(mainWin.salLastSyncLabel, Visibility.Visible, "Not enabled on this account", Brushes.Gray)
                    mainWin.setVisTextBlock(mainWin.salLastSyncDisplay, Visibility.Hidden)
                Else
                    dataElements("sal").isEnabled = True
                    mainWin.setEnabledBtn(mainWin.btnSalSync, True)
                    mainWin.setEnabledBtn(mainWin.btnSalSetLastSync, True)
                    mainWin.setTextBlockAttr(mainWin.salLastSyncLabel, Visibility.Visible, "Last Sync:", Brushes.Gray)
                End If
                If .syncCRD = False Then
                    dataElements("crd").isEnabled = False
                    mainWin.setEnabledBtn(mainWin.btnCrdSync, False)
                    mainWin.setEnabledBtn(mainWin.btnCrdSetLastSync, False)
                    mainWin.setTextBlockAttr(mainWin.crdLastSyncLabel, Visibility.Visible, "Not enabled on this account", Brushes.Gray)
                    mainWin.setVisTextBlock(mainWin.crdLastSyncDisplay, Visibility.Hidden)
                Else
                    dataElements("crd").isEnabled = True
                    mainWin.setEnabledBtn(mainWin.btnCrdSync, True)
                    mainWin.setEnabledBtn(mainWin.btnCrdSetLastSync, True)
                    mainWin.setTextBlockAttr(mainWin.crdLastSyncLabel, Visibility.Visible, "Last Sync:", Brushes.Gray)
                End If
                If .syncJRN = False Then
                    dataElements("jrn").isEnabled = False
                    mainWin.setEnabledBtn(mainWin.btnJrnSync, False)
                    mainWin.setEnabledBtn(mainWin.btnJrnSetLastSync, False)
                    mainWin.setTextBlockAttr(mainWin.jrnLastSyncLabel, Visibility.Visible, "Not enabled on this account", Brushes.Gray)
                    mainWin.setVisTextBlock(mainWin.jrnLastSyncDisplay, Visibility.Hidden)
                Else
                    dataElements("jrn").isEnabled = True
                    mainWin.setEnabledBtn(mainWin.btnJrnSync, True)
                    mainWin.setEnabledBtn(mainWin.btnJrnSetLastSync, True)
                    mainWin.setTextBlockAttr(mainWin.jrnLastSyncLabel, Visibility.Visible, "Last Sync:", Brushes.Gray)
                End If
                If .syncORD = False Then
                    dataElements("ord").isEnabled = False
                    mainWin.setEnabledBtn(mainWin.btnOrdSync, False)
                    mainWin.setEnabledBtn(mainWin.btnOrdSetLastSync, False)
                    mainWin.setTextBlockAttr(mainWin.ordLastSyncLabel, Visibility.Visible, "Not enabled on this account", Brushes.Gray)
                    mainWin.setVisTextBlock(mainWin.ordLastSyncDisplay, Visibility.Hidden)
                Else
                    dataElements("ord").isEnabled = True
                    mainWin.setEnabledBtn(mainWin.btnOrdSync, True)
                    mainWin.setEnabledBtn(mainWin.btnOrdSetLastSync, True)
                    mainWin.setTextBlockAttr(mainWin.ordLastSyncLabel, Visibility.Visible, "Last Sync:", Brushes.Gray)
                End If
                If .syncBIL = False Then
                    dataElements("bil").isEnabled = False
                    mainWin.setEnabledBtn(mainWin.btnBilSync, False)
                    mainWin.setEnabledBtn(mainWin.btnBilSetLastSync, False)
                    mainWin.setTextBlockAttr(mainWin.bilLastSyncLabel, Visibility.Visible, "Not enabled on this account", Brushes.Gray)
                    mainWin.setVisTextBlock(mainWin.bilLastSyncDisplay, Visibility.Hidden)
                Else
                    dataElements("bil").isEnabled = True
                    ' Unlike the other elements, the bil buttons copy btnStartSync's current
                    ' enabled state, so they stay disabled while a sync is running.
                    mainWin.setEnabledBtn(mainWin.btnBilSync, mainWin.getButtonEnabledState("btnStartSync"))
                    mainWin.setEnabledBtn(mainWin.btnBilSetLastSync, mainWin.getButtonEnabledState("btnStartSync"))
                    mainWin.setTextBlockAttr(mainWin.bilLastSyncLabel, Visibility.Visible, "Last Sync:", Brushes.Gray)
                End If
            End With
            ' Keys look like "last_sync_cus"; stripping the prefix gives the dataElements key
            ' "cus". Disabled elements are skipped, so their last_sync entry keeps its old value.
            ' Any error on one entry, such as an unknown key, is swallowed so the remaining
            ' entries are still applied.
            For Each element In checkin.syncTimes
                Try
                    If dataElements(Replace(element.Key, "last_sync_", "")).isEnabled Then
                        last_sync(element.Key) = UTCToLocalDate(element.Value)
                        mainWin.setLastSyncData(element.Key, UTCToLocalDate(element.Value), setVis)
                    End If
                Catch ex As Exception
                End Try
            Next
            checkAppState()
            ' After checkAppState, the auto-sync timer and its countdown are switched off directly
            ' whenever the service is paused or inactive.
            If qbSyncServicePaused Or qbSyncServiceActive = False Then
                mainWin.autoSyncTimer.IsEnabled = False
                mainWin.autoSyncCountdownTimer.IsEnabled = False
            End If
            ' Whenever checkin.currentSyncJob is present, running or ended, the timer is started
            ' with the argument 10; with no job it uses the default. The unit of that argument is
            ' defined by setPingTimer.
            If checkin.currentSyncJob Is Nothing Then
                mainWin.setPingTimer(True)
            Else
                mainWin.setPingTimer(True, 10)
            End If
        End If
        ' Runs after a completed check-in and when the check-in conditions were not met. It does
        ' not run after the early exits or the failed-request exit.
        updateWindowTitle()
    End Sub
    ''' <summary>
    ''' Finds one element's controls by name, built from dataType and capElement(dataType). If
    ''' capElement returns C, the names are badgeCMods, btnCSetLastSync and cardC, while dataType
    ''' "cus" gives cusProcIcon, cusProcStatusText, cusPrg and the cusLastSync pair. It then hides
    ''' the badge (count 0), processing icon, status text and progress bar. Finally it shows the
    ''' last-sync button, display and label and turns off the card highlight.
    ''' </summary>
    Private Sub clearSyncPending(ByVal dataType As String)
        Dim element As String
        element = capElement(dataType)
        Dim findBtn As Button = mainWin.getButton("badge" & element & "Mods")
        Dim findIcon As MaterialDesignThemes.Wpf.PackIcon = mainWin.getPackIcon(dataType & "ProcIcon")
        Dim findText As TextBlock = mainWin.getTextBlock(dataType & "ProcStatusText")
        Dim findLastSyncBtn As Button = mainWin.getButton("btn" & element & "SetLastSync")
        Dim findProgressBar As ProgressBar = mainWin.getProgressBar(dataType & "Prg")
        Dim findLastSyncDisplay As TextBlock = mainWin.getTextBlock(dataType & "LastSyncDisplay")
        Dim findLastSyncLabel As TextBlock = mainWin.getTextBlock(dataType & "LastSyncLabel")
        Dim findCard As MaterialDesignThemes.Wpf.Card = mainWin.getCard("card" & element)
        mainWin.setQBPendingBadge(findBtn, Visibility.Hidden, 0)
        mainWin.setMDIconAttr(findIcon, MaterialDesignThemes.Wpf.PackIconKind.AccountSwitch, Brushes.Blue, Visibility.Hidden)
        mainWin.setTextBlockAttr(findText, Visibility.Hidden, "", Brushes.Red)
        If singleSync Then mainWin.setVisBtn(findLastSyncBtn, Visibility.Visible)
        mainWin.setVisBtn(findLastSyncBtn, Visibility.Visible)
        mainWin.setVisPrg(findProgressBar, Visibility.Hidden)
        mainWin.setVisTextBlock(findLastSyncDisplay, Visibility.Visible)
        mainWin.setVisTextBlock(findLastSyncLabel, Visibility.Visible)
        mainWin.setCardBackground(findCard, False)
    End Sub
    ''' <summary>
    ''' Late binds five syncJob properties named from dataType; "inv" reads invCount, invDel,
    ''' invAdded, invUpdated and invProcessed. Nothing changes when the count is zero or less. There
    ''' is no Try here, so a missing property propagates to MotherShipPing.
    ''' </summary>
    Private Sub updateJobMetricsSingle(ByVal dataType As String)
        Dim element As String
        element = capElement(dataType)
        Dim recdCount As Integer = CallByName(syncJob, dataType & "Count", CallType.Get)
        Dim delCount As Integer = CallByName(syncJob, dataType & "Del", CallType.Get)
        Dim addedCount As Integer = CallByName(syncJob, dataType & "Added", CallType.Get)
        Dim updatedCount As Integer = CallByName(syncJob, dataType & "Updated", CallType.Get)
        Dim processed As Boolean = CallByName(syncJob, dataType & "Processed", CallType.Get)
        Dim findCard As MaterialDesignThemes.Wpf.Card = mainWin.getCard("card" & element)
        If recdCount > 0 Then
            With syncJob
                If processed Then
                    clearSyncPending(dataType)
                    ' Controls are re-enabled and auto-sync reset only when the job carries an end
                    ' date. While the job is still running, the element is only cleared.
                    If .dateEnded > 0 Then
                        mainWin.enableSyncControls()
                        If blnAutoSyncEnabled Then mainWin.resetAutoSync()
                    End If
                    mainWin.setCardBackground(findCard, False)
                Else
                    Dim findBtn As Button = mainWin.getButton("badge" & element & "Mods")
                    Dim findIcon As MaterialDesignThemes.Wpf.PackIcon = mainWin.getPackIcon(dataType & "ProcIcon")
                    Dim findText As TextBlock = mainWin.getTextBlock(dataType & "ProcStatusText")
                    Dim findLastSyncBtn As Button = mainWin.getButton("btn" & element & "SetLastSync")
                    Dim findProgressBar As ProgressBar = mainWin.getProgressBar(dataType & "Prg")
                    Dim findLastSyncDisplay As TextBlock = mainWin.getTextBlock(dataType & "LastSyncDisplay")
                    Dim findLastSyncLabel As TextBlock = mainWin.getTextBlock(dataType & "LastSyncLabel")
                    mainWin.setVisBtn(findLastSyncBtn, Visibility.Hidden)
                    mainWin.setVisTextBlock(findLastSyncLabel, Visibility.Hidden)
                    mainWin.setVisTextBlock(findLastSyncDisplay, Visibility.Hidden)
                    ' The badge shows work still outstanding. With Count 10, Del 2, Added 4 and
                    ' Updated 3, it shows 2 + 10 - (4 + 3) = 5.
                    mainWin.setQBPendingBadge(findBtn, Visibility.Visible, delCount + recdCount - (addedCount + updatedCount))
                    mainWin.setMDIconAttr(findIcon, MaterialDesignThemes.Wpf.PackIconKind.BriefcaseProcessing, Brushes.DarkGreen, Visibility.Visible)
                    mainWin.setTextBlockAttr(findText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)
                    mainWin.setCardBackground(findCard, True)
                End If
            End With
        End If
    End Sub
    ''' <summary>
    ''' Same per-element update as updateJobMetricsSingle, applied to every enabled element.
    ''' Property names come from element.Value.name, while the enabled check uses element.Key. Any
    ''' failure on one element, including a missing property, is swallowed so the loop continues.
    ''' </summary>
    Private Sub updateJobMetrics()
        For Each element In dataElements
            Dim dataType As String = element.Value.name
            Dim element_cap As String = capElement(dataType)
            If dataElements(element.Key).isEnabled Then
                Try
                    Dim recdCount As Integer = CallByName(syncJob, dataType & "Count", CallType.Get)
                    Dim delCount As Integer = CallByName(syncJob, dataType & "Del", CallType.Get)
                    Dim addedCount As Integer = CallByName(syncJob, dataType & "Added", CallType.Get)
                    Dim updatedCount As Integer = CallByName(syncJob, dataType & "Updated", CallType.Get)
                    Dim processed As Boolean = CallByName(syncJob, dataType & "Processed", CallType.Get)
                    Dim findCard As MaterialDesignThemes.Wpf.Card = mainWin.getCard("card" & element_cap)
                    If recdCount > 0 Then
                        If processed Then
                            clearSyncPending(dataType)
                            mainWin.setCardBackground(findCard, False)
                        Else
                            Dim findBtn As Button = mainWin.getButton("badge" & element_cap & "Mods")
                            Dim findIcon As MaterialDesignThemes.Wpf.PackIcon = mainWin.getPackIcon(dataType & "ProcIcon")
                            Dim findText As TextBlock = mainWin.getTextBlock(dataType & "ProcStatusText")
                            Dim findLastSyncBtn As Button = mainWin.getButton("btn" & element_cap & "SetLastSync")
                            Dim findProgressBar As ProgressBar = mainWin.getProgressBar(dataType & "Prg")
                            Dim findLastSyncDisplay As TextBlock = mainWin.getTextBlock(dataType & "LastSyncDisplay")
                            Dim findLastSyncLabel As TextBlock = mainWin.getTextBlock(dataType & "LastSyncLabel")
                            With syncJob
                                mainWin.setVisBtn(findLastSyncBtn, Visibility.Hidden)
                                mainWin.setVisTextBlock(findLastSyncLabel, Visibility.Hidden)
                                mainWin.setVisTextBlock(findLastSyncDisplay, Visibility.Hidden)
                                ' Uses the same outstanding-count formula as the single-element
                                ' path: Del + Count - (Added + Updated).
                                mainWin.setQBPendingBadge(findBtn, Visibility.Visible, delCount + recdCount - (addedCount + updatedCount))
                                mainWin.setMDIconAttr(findIcon, MaterialDesignThemes.Wpf.PackIconKind.BriefcaseProcessing, Brushes.DarkGreen, Visibility.Visible)
                                mainWin.setTextBlockAttr(findText, Visibility.Visible, "Sync Job Pending...", Brushes.Red)
                                mainWin.setCardBackground(findCard, True)
                            End With
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub
    ''' <summary>
    ''' Resets every element's card through clearSyncPending, whether or not the element is enabled.
    ''' </summary>
    Private Sub clearAllPendingSync()
        For Each element In dataElements
            clearSyncPending(element.Value.name)
        Next
    End Sub
End Module
End Namespace
