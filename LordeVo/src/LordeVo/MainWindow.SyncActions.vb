Imports System.Threading
Imports System.Windows
Imports System.Windows.Media
Imports Galdetec.Data.Integrations.Accounting.QBD.Sync

Namespace LordeVo
Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow

    ''' <summary>
    ''' The data elements in the order of their cards; a full sync runs them in this order.
    ''' </summary>
    Private ReadOnly syncCardOrder() As String = {"act", "ctp", "cus", "emp", "ven", "itm", "cls", "pmd", "trm",
        "tax", "inv", "sal", "ord", "pay", "crd", "chk", "bil", "jrn"}
    ''' <summary>
    ''' The element whose last sync the set-last-sync dialog is showing.
    ''' </summary>
    Private setLastSyncElement As String = ""

    ''' <summary>
    ''' The handlers written in MainWindow.Scheduler are joined to their controls and timer here, once the
    ''' constructor has created the timers.
    ''' </summary>
    Private Sub joinSchedulerHandlers(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        AddHandler syncTypeInterval.Click, AddressOf syncScheduleTypeClick
        AddHandler syncTypeSpecificTime.Click, AddressOf syncScheduleTypeClick
        AddHandler btnSaveSchedulerSettings.Click, AddressOf cmdSaveSchedulerSettings
        AddHandler syncScheduleSaveMessageTimer.Tick, AddressOf syncScheduleSaveMessageTimer_Tick
        AddHandler btnForceJobStart.Click, AddressOf force_job_start
    End Sub

    ''' <summary>
    ''' A sync starts only while QuickBooks, the portal and the service are up and no job or sync
    ''' thread is running.
    ''' </summary>
    Private Function syncReady() As Boolean
        If Not (QBConnected And syncConnected And qbSyncServiceActive) Then
            WriteLog("Sync not started: QuickBooks, the portal or the sync service is not ready.", False)
            Return False
        End If
        If (syncJob IsNot Nothing AndAlso syncJob.dateEnded = 0 AndAlso syncJob.jobId <> "") Or
            (allSyncThread IsNot Nothing AndAlso allSyncThread.IsAlive) Or
            (singleSyncThread IsNot Nothing AndAlso singleSyncThread.IsAlive) Then
            WriteLog("Sync not started: a sync job is running.", False)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' One launcher for the single-type syncs. The element is the middle of the button's name:
    ''' btnCusSync gives "cus".
    ''' </summary>
    Private Sub btnSingleSync_Click(sender As Object, e As RoutedEventArgs) Handles btnActSync.Click, btnCtpSync.Click,
        btnCusSync.Click, btnEmpSync.Click, btnVenSync.Click, btnItmSync.Click, btnClsSync.Click, btnPmdSync.Click,
        btnTrmSync.Click, btnTaxSync.Click, btnInvSync.Click, btnSalSync.Click, btnOrdSync.Click, btnPaySync.Click,
        btnCrdSync.Click, btnChkSync.Click, btnBilSync.Click, btnJrnSync.Click
        Dim element As String = LCase(Mid(sender.Name, 4, 3))
        If Not syncReady() Then Exit Sub
        singleSync = True
        newSyncStarted = True
        syncJobTotRecords = 0
        disableSyncControls()
        pauseAutoSyncTimers()
        setTextBlockAttr(txtNextSync, Visibility.Visible, "Sync In Progress", Brushes.Red)
        singleSyncThread = New Thread(Sub() runSingleSync(element))
        singleSyncThread.IsBackground = True
        singleSyncThread.Start()
    End Sub

    ''' <summary>
    ''' Runs on singleSyncThread. The module opens its own job and finishes the card and the controls.
    ''' </summary>
    Private Sub runSingleSync(element As String)
        Try
            SessionManager.BeginSession("", QBFC14Lib.ENOpenMode.omDontCare)
        Catch ex As Exception
        End Try
        Try
            syncElement(element, False, True)
            inboundSyncElement(element)
        Catch ex As Exception
            WriteLog("Error: " & ex.Message, False)
            enableSyncControls()
        End Try
        Try
            SessionManager.EndSession()
        Catch ex As Exception
            WriteLog(ex.Message, False)
        End Try
        ' Checks open no job, so nothing else clears the flag.
        newSyncStarted = False
    End Sub

    ''' <summary>
    ''' QuickBooks to portal for one element. Checks only come in from the portal.
    ''' </summary>
    Private Sub syncElement(element As String, blnSecondarySync As Boolean, blnIsFinalElement As Boolean)
        Select Case element
            Case "act" : account_sync.sync_accounts()
            Case "ctp" : customer_type_sync.sync_customer_types()
            Case "cus" : customer_sync.sync_customers(blnSecondarySync, blnIsFinalElement)
            Case "emp" : employee_sync.sync_employees()
            Case "ven" : VendorSync.sync()
            Case "itm" : ItemSync.sync(blnSecondarySync, blnIsFinalElement)
            Case "cls" : class_sync.sync_classes()
            Case "pmd" : payment_method_sync.sync_payment_methods()
            Case "trm" : term_sync.sync_terms()
            Case "tax" : tax_sync.sync_tax_codes()
            Case "inv" : invoice_sync.sync_invoices(blnSecondarySync, blnIsFinalElement)
            Case "sal" : sales_receipt_sync.sync_sales_receipts()
            Case "ord" : sales_order_sync.sync_sales_orders()
            Case "pay" : payment_sync.sync_payments(blnSecondarySync, blnIsFinalElement)
            Case "crd" : credit_memo_sync.sync_credit_memos()
            Case "bil" : bill_sync.sync_bills(blnSecondarySync, blnIsFinalElement)
            Case "jrn" : journal_sync.sync_journals()
        End Select
    End Sub

    ''' <summary>
    ''' Portal to QuickBooks for the elements that have an inbound sync.
    ''' </summary>
    Private Sub inboundSyncElement(element As String)
        Select Case element
            Case "cus" : customer_sync.inboundSync()
            Case "emp" : employee_sync.inboundSync()
            Case "ven" : VendorSync.inboundSync()
            Case "inv" : invoice_sync.inboundSync()
            Case "pay" : payment_sync.inboundSync()
            Case "chk" : trans_check_sync.inboundSync()
        End Select
    End Sub

    Private Sub btnStartSync_Click(sender As Object, e As RoutedEventArgs) Handles btnStartSync.Click
        startFullSync()
    End Sub

    ''' <summary>
    ''' Starts the full sync on allSyncThread; False when it cannot start now.
    ''' </summary>
    Private Function startFullSync() As Boolean
        If Not syncReady() Then Return False
        singleSync = False
        newSyncStarted = True
        disableSyncControls()
        pauseAutoSyncTimers()
        setTextBlockAttr(txtNextSync, Visibility.Visible, "Sync In Progress", Brushes.Red)
        allSyncThread = New Thread(AddressOf runFullSync)
        allSyncThread.IsBackground = True
        allSyncThread.Start()
        Return True
    End Function

    ''' <summary>
    ''' Every enabled element uploads into one job, the inbound syncs follow, then the job is
    ''' processed and the check-in that sees it end runs the balance update.
    ''' </summary>
    Private Sub runFullSync()
        Try
            SessionManager.BeginSession("", QBFC14Lib.ENOpenMode.omDontCare)
        Catch ex As Exception
        End Try
        Try
            syncJobTotRecords = 0
            syncJob = getNewSync("all")
            For Each element As String In syncCardOrder
                If dataElements(element).isEnabled Then syncElement(element, True, False)
            Next
            For Each element As String In syncCardOrder
                If dataElements(element).isEnabled Then inboundSyncElement(element)
            Next
            startJobProcessing(syncJob.jobId)
            blnNeedsBalUpdate = True
        Catch ex As Exception
            WriteLog("Error: " & ex.Message, False)
        End Try
        Try
            SessionManager.EndSession()
        Catch ex As Exception
            WriteLog(ex.Message, False)
        End Try
        newSyncStarted = False
        checkConnection.MotherShipPing()
    End Sub

    Private Sub chkAutoSync_Click(sender As Object, e As RoutedEventArgs) Handles chkAutoSync.Click
        blnAutoSyncEnabled = chkAutoSync.IsChecked.GetValueOrDefault()
        My.Settings.auto_sync = blnAutoSyncEnabled
        My.Settings.Save()
        If blnAutoSyncEnabled Then
            resetAutoSync()
        Else
            pauseAutoSyncTimers()
            setTextBlockAttr(txtNextSync, Visibility.Visible, "", New BrushConverter().ConvertFrom("#dee3e5"))
        End If
    End Sub

    ''' <summary>
    ''' Works out nextAutoSync from the schedules and starts the timer that runs it and the
    ''' countdown.
    ''' </summary>
    Public Sub resetAutoSync()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(resetAutoSyncHandler)
        Else
            pauseAutoSyncTimers()
            If Not blnAutoSyncEnabled Then Exit Sub
            nextAutoSync = getNextAutoSync(Now)
            If nextAutoSync = DateTime.MinValue Then
                setTextBlockAttr(txtNextSync, Visibility.Visible, "No sync schedule", New BrushConverter().ConvertFrom("#dee3e5"))
                Exit Sub
            End If
            ' The timer's ceiling is Int32.MaxValue milliseconds, about 24.8 days.
            Dim wait As TimeSpan = nextAutoSync - Now
            If wait.TotalMilliseconds > Int32.MaxValue Then wait = TimeSpan.FromMilliseconds(Int32.MaxValue)
            If wait < TimeSpan.FromSeconds(1) Then wait = TimeSpan.FromSeconds(1)
            autoSyncTimer.Interval = wait
            autoSyncTimer.IsEnabled = True
            autoSyncCountdownTimer.Interval = TimeSpan.FromSeconds(1)
            autoSyncCountdownTimer.IsEnabled = True
            autoSyncCountdownTimer_Tick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The earliest time of the active schedules after fromTime, or DateTime.MinValue when none
    ''' gives one. Interval schedules count from fromTime; a time outside the schedule's valid
    ''' range moves to the start of the range.
    ''' </summary>
    Private Function getNextAutoSync(fromTime As Date) As Date
        Dim nextSync As Date = DateTime.MinValue
        For Each sched As SyncSchedule In syncSchedules
            If sched.isActive Then
                Dim blnRange As Boolean = sched.syncTimeRange.SyncTimeRangeType = syncValidTimeRangeType.timeRange
                Dim rangeStart, rangeEnd As TimeSpan
                If blnRange Then
                    blnRange = TimeSpan.TryParse(sched.syncTimeRange.startTime, rangeStart) And TimeSpan.TryParse(sched.syncTimeRange.endTime, rangeEnd)
                End If
                Dim candidates As New List(Of Date)
                If sched.scheduleType = Galdetec.Data.Integrations.Accounting.QBD.Sync.syncScheduleType.intervals Then
                    If sched.intervalSchedule.interval > 0 Then
                        Dim c As Date
                        If sched.intervalSchedule.intervalType = syncIntervalType.minutes Then
                            c = fromTime.AddMinutes(sched.intervalSchedule.interval)
                        Else
                            c = fromTime.AddHours(sched.intervalSchedule.interval)
                        End If
                        If blnRange AndAlso Not inTimeRange(c.TimeOfDay, rangeStart, rangeEnd) Then
                            c = c.Date + rangeStart
                            If c < fromTime.AddSeconds(1) Then c = c.AddDays(1)
                        End If
                        candidates.Add(c)
                    End If
                Else
                    For Each st As SpecificTimeShedule In sched.specificTimes
                        Dim t As TimeSpan
                        If TimeSpan.TryParse(st.scheduledTime, t) AndAlso (Not blnRange OrElse inTimeRange(t, rangeStart, rangeEnd)) Then
                            Dim c As Date = fromTime.Date + t
                            If c <= fromTime Then c = c.AddDays(1)
                            candidates.Add(c)
                        End If
                    Next
                End If
                For Each c As Date In candidates
                    If nextSync = DateTime.MinValue Or c < nextSync Then nextSync = c
                Next
            End If
        Next
        Return nextSync
    End Function

    ''' <summary>
    ''' A range whose start is after its end runs over midnight.
    ''' </summary>
    Private Function inTimeRange(t As TimeSpan, rangeStart As TimeSpan, rangeEnd As TimeSpan) As Boolean
        If rangeStart <= rangeEnd Then Return t >= rangeStart And t <= rangeEnd
        Return t >= rangeStart Or t <= rangeEnd
    End Function

    Public Sub pauseAutoSyncTimers()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(pauseAutoSyncTimersHandler)
        Else
            autoSyncTimer.IsEnabled = False
            autoSyncCountdownTimer.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' The scheduled full sync. One that cannot start now waits for the next scheduled time.
    ''' </summary>
    Private Sub autoSyncTimer_Tick(sender As Object, e As EventArgs) Handles autoSyncTimer.Tick
        pauseAutoSyncTimers()
        If Not startFullSync() Then resetAutoSync()
    End Sub

    Private Sub autoSyncCountdownTimer_Tick(sender As Object, e As EventArgs) Handles autoSyncCountdownTimer.Tick
        Dim remaining As TimeSpan = nextAutoSync - Now
        If remaining < TimeSpan.Zero Then remaining = TimeSpan.Zero
        setTextBlockAttr(txtNextSync, Visibility.Visible, String.Format("Next Sync: {0}:{1:00}:{2:00}", Int(remaining.TotalHours), remaining.Minutes, remaining.Seconds),
            New BrushConverter().ConvertFrom("#dee3e5"))
    End Sub

    ''' <summary>
    ''' Opens the set-last-sync dialog for the element of the set button that was clicked (or whose
    ''' date was clicked): btnCusSetLastSync gives "cus". The pickers start at the stored time.
    ''' </summary>
    Public Sub openDialogSetLastSync(sender As Object, e As RoutedEventArgs) Handles btnActSetLastSync.Click,
        btnCtpSetLastSync.Click, btnCusSetLastSync.Click, btnEmpSetLastSync.Click, btnVenSetLastSync.Click,
        btnItmSetLastSync.Click, btnClsSetLastSync.Click, btnPmdSetLastSync.Click, btnTrmSetLastSync.Click,
        btnTaxSetLastSync.Click, btnInvSetLastSync.Click, btnSalSetLastSync.Click, btnOrdSetLastSync.Click,
        btnPaySetLastSync.Click, btnCrdSetLastSync.Click, btnChkSetLastSync.Click, btnBilSetLastSync.Click,
        btnJrnSetLastSync.Click
        setLastSyncElement = LCase(Mid(sender.Name, 4, 3))
        Dim settingName As String = "last_sync_" & setLastSyncElement
        SetSyncLabel.Text = "Set last sync: " & dataElements(setLastSyncElement).descriptionPlural
        If last_sync.ContainsKey(settingName) Then
            lastSyncDatePicker.SelectedDate = last_sync(settingName).Date
            lastSyncTimePicker.SelectedTime = last_sync(settingName)
        Else
            lastSyncDatePicker.SelectedDate = Nothing
            lastSyncTimePicker.SelectedTime = Nothing
        End If
        dialogSetLastSync.IsOpen = True
    End Sub

    ''' <summary>
    ''' The picked date with the picked time of day: no date means today, no time means midnight,
    ''' neither means nothing was picked.
    ''' </summary>
    Private Function getPickedLastSync() As Date?
        Dim pickedDate As Date? = lastSyncDatePicker.SelectedDate
        Dim pickedTime As Date? = lastSyncTimePicker.SelectedTime
        If Not pickedDate.HasValue And Not pickedTime.HasValue Then Return Nothing
        Dim picked As Date = If(pickedDate.HasValue, pickedDate.Value.Date, Today)
        If pickedTime.HasValue Then picked = picked + pickedTime.Value.TimeOfDay
        Return picked
    End Function

    Private Sub btnSaveSync_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveSync.Click
        Dim picked As Date? = getPickedLastSync()
        dialogSetLastSync.IsOpen = False
        If Not picked.HasValue Then Exit Sub
        Dim settingName As String = "last_sync_" & setLastSyncElement
        Dim syncTime As Integer = UnixTime(picked.Value)
        WriteLog("Setting " & dataElements(setLastSyncElement).description & " last sync: " & picked.Value, False)
        threadWorker1 = New Thread(Sub() setSyncTime(settingName, syncTime))
        threadWorker1.IsBackground = True
        threadWorker1.Start()
    End Sub

    ''' <summary>
    ''' Sets the picked time on every enabled element and as the last full build.
    ''' </summary>
    Private Sub btnSaveSyncFull_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveSyncFull.Click
        Dim picked As Date? = getPickedLastSync()
        dialogSetLastSync.IsOpen = False
        If Not picked.HasValue Then Exit Sub
        Dim syncTime As Integer = UnixTime(picked.Value)
        WriteLog("Setting all last syncs: " & picked.Value, False)
        threadWorker1 = New Thread(
            Sub()
                For Each de As KeyValuePair(Of String, DataElement) In dataElements
                    If de.Value.isEnabled Then setSyncTime("last_sync_" & de.Value.name, syncTime)
                Next
                setSyncTime("last_full_build", syncTime)
            End Sub)
        threadWorker1.IsBackground = True
        threadWorker1.Start()
    End Sub

    Private Sub btnDisplaySyncKey_Click(sender As Object, e As RoutedEventArgs) Handles btnDisplaySyncKey.Click
        ShowleftFlyout()
    End Sub

    Private Sub btnPortalConnectRetry_Click(sender As Object, e As RoutedEventArgs) Handles btnPortalConnectRetry.Click
        If pingThread IsNot Nothing AndAlso pingThread.IsAlive Then Exit Sub
        hideCardPortalConnectFail()
        showPortalConnectBusy()
        pingThread = New Thread(AddressOf portalConnectRetry)
        pingThread.IsBackground = True
        pingThread.Start()
    End Sub

    ''' <summary>
    ''' Runs on pingThread: authentication, service check and check-in.
    ''' </summary>
    Private Sub portalConnectRetry()
        If checkConnection.Test_Login(True, True) Then
            checkConnection.qbSyncServActive(False)
            checkConnection.MotherShipPing()
        End If
        checkAppState()
    End Sub
End Class
End Namespace
