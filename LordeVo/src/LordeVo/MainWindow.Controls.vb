Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports MaterialDesignThemes.Wpf

Namespace LordeVo
''' <summary>
''' The window's plumbing: the delegates that run the setters and getters on the UI thread, the
''' timers, the tray icon and the start-up checks.
''' </summary>
Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow

    ''' <summary>
    ''' Each delegate type matches the signature of the method it re-runs on the UI thread. The
    ''' handler fields bound in the constructor hold instances of these types, and the setters and
    ''' getters pass them to Dispatcher.Invoke.
    ''' </summary>
    Private Delegate Sub setAppTitleTextDelegate(text As String)
    Private Delegate Function getSelectedTabIndexDelegate() As Integer
    Private Delegate Sub SetStatsBoxDelegate(text As String)
    Private Delegate Sub SetSyncStatusContentDelegate(content As String)
    Private Delegate Sub setPingTimerDelegate(enabled As Boolean, seconds As Integer)
    Private Delegate Sub resetAutoSyncDelegate()
    Private Delegate Sub pauseAutoSyncTimersDelegate()
    Private Delegate Sub setQBPollTimerDelegate(enabled As Boolean)
    Private Delegate Sub setTextBlockAttrDelegate(ctrl As TextBlock, vis As Visibility, text As String, color As Brush)
    Private Delegate Sub setTextBlockFontSizeDelegate(ctrl As TextBlock, size As Double)
    Private Delegate Sub setTextBoxValueDelegate(name As String, value As String)
    Private Delegate Function getTextBoxValueDelegate(name As String) As String
    Private Delegate Sub setMaskedTextBoxValueDelegate(name As String, value As String)
    Private Delegate Sub setCurrCompanyFileLabelDelegate(company As String)
    Private Delegate Sub setProgressBarAttrDelegate(ctrl As ProgressBar, value As Integer, max As Integer, vis As Visibility, color As Brush)
    Private Delegate Sub setMDIconAttrDelegate(ctrl As PackIcon, kind As PackIconKind, color As Brush, vis As Visibility)
    Private Delegate Sub setWindowTitleDelegate(title As String)
    Private Delegate Function getButtonEnabledStateDelegate(name As String) As Boolean
    Private Delegate Function getButtonDelegate(name As String) As Button
    Private Delegate Function getCardDelegate(name As String) As Card
    Private Delegate Function getProgressBarDelegate(name As String) As ProgressBar
    Private Delegate Function getRadioButtonDelegate(name As String) As RadioButton
    Private Delegate Sub setRadioButtonCheckedDelegate(name As String, checked As Boolean)
    Private Delegate Function getRadioButtonCheckedDelegate(name As String) As Boolean
    Private Delegate Sub setActiveTabDelegate(name As String, index As Integer)
    Private Delegate Sub setGridEnabledDelegate(grid As Grid, enabled As Boolean)
    Private Delegate Sub setComboBoxIsSelectedDelegate(name As String, selected As Boolean)
    Private Delegate Sub setCheckboxCheckedDelegate(ctrl As CheckBox, checked As Boolean)
    Private Delegate Function getComboBoxIsSelectedDelegate(name As String) As Boolean
    Private Delegate Function getTextBlockDelegate(name As String) As TextBlock
    Private Delegate Function getPackIconDelegate(name As String) As PackIcon
    Private Delegate Sub setLastSyncDataDelegate(dataType As String, lastSync As Date, vis As Visibility)
    Private Delegate Sub addLogItemDelegate(message As String)
    Private Delegate Sub purgeLiveLogDelegate()
    Private Delegate Sub quitAppDelegate()
    Private Delegate Sub showErrorMessageDelegate(message As String)
    Private Delegate Sub setQBConnectStatusDelegate(status As String)
    Private Delegate Sub enableErrorDisplayDelegate()
    Private Delegate Sub disableErrorDisplayDelegate()
    Private Delegate Sub showCardQBConnectFailDelegate()
    Private Delegate Sub hideCardQBConnectFailDelegate()
    Private Delegate Sub showCardPortalConnectFailDelegate()
    Private Delegate Sub hideCardPortalConnectFailDelegate()
    Private Delegate Sub showCardPortalMaintDelegate()
    Private Delegate Sub hideCardPortalMaintDelegate()
    Private Delegate Sub setQBSyncPauseTextDelegate(title As String, content As String)
    Private Delegate Sub ShowleftFlyoutDelegate()
    Private Delegate Sub HideleftFlyoutDelegate()
    Private Delegate Sub setSyncStateDelegate(state As String)
    Private Delegate Sub enablePrimaryControlsDelegate()
    Private Delegate Sub disablePrimaryControlsDelegate()
    Private Delegate Sub enableSyncControlsDelegate()
    Private Delegate Sub disableSyncControlsDelegate()
    Private Delegate Sub setServiceInactiveStateDelegate()
    Private Delegate Sub setServiceActiveStateDelegate()
    Private Delegate Sub showQBConnectBusyDelegate()
    Private Delegate Sub hideQBConnectBusyDelegate()
    Private Delegate Sub setPortalConnectStatusDelegate(status As String)
    Private Delegate Sub setQBSyncStatusDelegate(status As String)
    Private Delegate Sub showPortalConnectBusyDelegate()
    Private Delegate Sub hidePortalConnectBusyDelegate()
    Private Delegate Sub setVisBtnDelegate(btn As Button, vis As Visibility)
    Private Delegate Sub setEnabledBtnDelegate(btn As Button, enabled As Boolean)
    Private Delegate Sub setVisPrgDelegate(prg As ProgressBar, vis As Visibility)
    Private Delegate Sub setVisTextBlockDelegate(ctrl As TextBlock, vis As Visibility)
    Private Delegate Sub setVisLabelDelegate(ctrl As Label, vis As Visibility)
    Private Delegate Sub setCardBackgroundDelegate(card As Card, pending As Boolean)
    Private Delegate Sub SetPendingBadgesDelegate()
    Private Delegate Sub setQBPendingBadgeDelegate(btn As Button, vis As Visibility, count As Integer)

    ''' <summary>
    ''' InitializeComponent must run before any control is touched. Storing Me in syncMain.mainWin
    ''' lets other code reach these setters and getters.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        syncMain.mainWin = Me

        ' Each handler is bound once here, on the UI thread. A setter called from a worker thread
        ' hands its handler to Dispatcher.Invoke, so it must already be assigned. Some fields use
        ' other names, such as addLogItem and setQBConnStatus.
        setAppTitleTextHandler = AddressOf setAppTitleText
        getSelectedTabIndexHandler = AddressOf getSelectedTabIndex
        SetSyncStatusContentHandler = AddressOf SetSyncStatusContent
        setPingTimerHandler = AddressOf setPingTimer
        resetAutoSyncHandler = AddressOf resetAutoSync
        pauseAutoSyncTimersHandler = AddressOf pauseAutoSyncTimers
        setQBPollTimerHandler = AddressOf setQBPollTimer
        setTextBlockAttrHandler = AddressOf setTextBlockAttr
        setTextBoxValueHandler = AddressOf setTextBoxValue
        getTextBoxValueHandler = AddressOf getTextBoxValue
        setMaskedTextBoxValueHandler = AddressOf setMaskedTextBoxValue
        setCurrCompanyFileLabelHandler = AddressOf setCurrCompanyFileLabel
        setProgressBarAttrHandler = AddressOf setProgressBarAttr
        setMDIconAttrHandler = AddressOf setMDIconAttr
        setWindowTitleHandler = AddressOf setWindowTitle
        getButtonEnabledStateHandler = AddressOf getButtonEnabledState
        getButtonHandler = AddressOf getButton
        getCardHandler = AddressOf getCard
        getProgressBarHandler = AddressOf getProgressBar
        setRadioButtonCheckedHandler = AddressOf setRadioButtonChecked
        setActiveTabHandler = AddressOf setActiveTab
        setComboBoxisSelectedHandler = AddressOf setComboBoxIsSelected
        setCheckboxCheckedHandler = AddressOf setCheckboxChecked
        getComboBoxisSelectedHandler = AddressOf getComboBoxIsSelected
        getTextBlockHandler = AddressOf getTextBlock
        getPackIconHandler = AddressOf getPackIcon
        setLastSyncDataHandler = AddressOf setLastSyncData
        addLogItem = AddressOf addLiveLogItem
        purgeLiveLogHandler = AddressOf purgeLiveLog
        setQBConnStatus = AddressOf setQBConnectStatus
        enableErrorDisplayDeleg = AddressOf enableErrorDisplay
        disableErrorDisplayDeleg = AddressOf disableErrorDisplay
        showCardQBConnectFailDeleg = AddressOf showCardQBConnectFail
        hideCardQBConnectFailDeleg = AddressOf hideCardQBConnectFail
        showCardPortalConnectFailDeleg = AddressOf showCardPortalConnectFail
        hideCardPortalConnectFailDeleg = AddressOf hideCardPortalConnectFail
        showCardPortalMaintDeleg = AddressOf showCardPortalMaint
        hideCardPortalMaintDeleg = AddressOf hideCardPortalMaint
        setQBSyncPauseTextDeleg = AddressOf setQBSyncPauseText
        ShowleftFlyoutDeleg = AddressOf ShowleftFlyout
        HideleftFlyoutDeleg = AddressOf HideleftFlyout
        enablePrimaryControlsDeleg = AddressOf enablePrimaryControls
        disablePrimaryControlsDeleg = AddressOf disablePrimaryControls
        enableSyncControlsDeleg = AddressOf enableSyncControls
        disableSyncControlsDeleg = AddressOf disableSyncControls
        showQBConnectBusyDeleg = AddressOf showQBConnectBusy
        hideQBConnectBusyDeleg = AddressOf hideQBConnectBusy
        setPortalConnectStatusDeleg = AddressOf setPortalConnectStatus
        setQBSyncStatusDeleg = AddressOf setQBSyncStatus
        showPortalConnectBusyDeleg = AddressOf showPortalConnectBusy
        hidePortalConnectBusyDeleg = AddressOf hidePortalConnectBusy
        setVisBtnHandler = AddressOf setVisBtn
        setEnabledBtnHandler = AddressOf setEnabledBtn
        setVisPrgHandler = AddressOf setVisPrg
        setVisTextBlockHandler = AddressOf setVisTextBlock
        setCardBackgroundHandler = AddressOf setCardBackground
        SetPendingBadgesHandler = AddressOf SetPendingBadges
        setQBPendingBadgeHandler = AddressOf setQBPendingBadge

        ' timer1 starts the start-up checks once the window is up; the ping and QuickBooks poll
        ' intervals are set again by setPingTimer and kept by setQBPollTimer.
        timer1 = New DispatcherTimer With {.Interval = TimeSpan.FromMilliseconds(500)}
        pingTimer = New DispatcherTimer With {.Interval = TimeSpan.FromSeconds(60)}
        qbTimer = New DispatcherTimer With {.Interval = TimeSpan.FromSeconds(30)}
        autoSyncTimer = New DispatcherTimer
        autoSyncCountdownTimer = New DispatcherTimer
        syncScheduleSaveMessageTimer = New DispatcherTimer

        ' A Windows Forms tray icon is used from this WPF window. Its picture is taken from the
        ' running executable's file, and it is visible from the start. setWindowTitle replaces its
        ' text later.
        m_NotifyIcon = New System.Windows.Forms.NotifyIcon With {
            .Icon = System.Drawing.Icon.ExtractAssociatedIcon(Reflection.Assembly.GetExecutingAssembly().Location),
            .Text = "QuadeTo Sync",
            .ContextMenuStrip = New System.Windows.Forms.ContextMenuStrip,
            .Visible = True}
        ' Exit goes through closeFinal, so the Closing handler lets the window actually close.
        m_NotifyIcon.ContextMenuStrip.Items.Add("Open", Nothing, Sub() showFromTray())
        m_NotifyIcon.ContextMenuStrip.Items.Add("Exit", Nothing, Sub() closeFinal())
    End Sub

    ''' <summary>
    ''' The start-up checks wait for Loaded plus one 500 ms tick, so they begin only after the
    ''' window is up.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        timer1.IsEnabled = True
    End Sub

    Private Sub timer1_Tick(sender As Object, e As EventArgs) Handles timer1.Tick
        ' The timer turns itself off first, so the checks run once. They run on a background
        ' thread that does not keep the process alive and does not block the UI.
        timer1.IsEnabled = False
        threadWorker1 = New Thread(AddressOf startUpChecks) With {.IsBackground = True}
        threadWorker1.Start()
    End Sub

    ''' <summary>
    ''' Runs on threadWorker1: key, QuickBooks, authentication, service, sync times and check-in,
    ''' then the cards and the timers.
    ''' </summary>
    Private Sub startUpChecks()
        ' This runs on a worker thread, so every UI change below goes through the marshalling
        ' setters.
        syncMain.WriteLog("QuadeTo Sync " & syncMain.appVersion.ToString & " starting...")
        syncMain.getSyncKey()
        ' The saved auto-sync setting is read before the checkbox is set from it.
        syncMain.blnAutoSyncEnabled = My.Settings.auto_sync
        setCheckboxChecked(chkAutoSync, syncMain.blnAutoSyncEnabled)
        ' QuickBooks connections are opened before the check. The company file name is read only
        ' when QuickBooks answers.
        syncMain.openQBConnections()
        If checkQBConnection.CheckQuickBooksConnection(False) Then syncMain.getQBCompanyFileName()
        ' An empty key, or the placeholder text, opens the left flyout to ask for a key, and the
        ' portal login is skipped. Otherwise sync times and the check-in ping follow only after a
        ' successful login and an active sync service.
        If syncMain.sync_key = "" Or syncMain.sync_key = "add key here" Then
            syncMain.WriteLog("No sync key. Please enter your sync key.")
            ShowleftFlyout()
        ElseIf checkConnection.Test_Login(False, True) Then
            If checkConnection.qbSyncServActive(False) Then
                syncTimes.getAllSyncTimes()
                checkConnection.MotherShipPing()
            End If
        End If
        ' initCompleted is set on every path, including a missing key or a failed login, before
        ' the app state and title are worked out.
        syncMain.initCompleted = True
        syncMain.checkAppState()
        syncMain.updateWindowTitle()
        ' The QuickBooks poll always starts. The ping timer starts only when authenticated.
        setQBPollTimer(True)
        If syncMain.Authenticated Then setPingTimer(True)
    End Sub

    Private Sub pingTimer_Tick(sender As Object, e As EventArgs) Handles pingTimer.Tick
        ' A new ping thread starts only after the previous one has finished, so a slow check-in
        ' never piles up threads.
        If pingThread Is Nothing OrElse Not pingThread.IsAlive Then
            pingThread = New Thread(AddressOf checkConnection.MotherShipPing) With {.IsBackground = True}
            pingThread.Start()
        End If
    End Sub

    ''' <summary>
    ''' Polls QuickBooks on its own connection, but not while a sync thread holds QuickBooks.
    ''' </summary>
    Private Sub qbTimer_Tick(sender As Object, e As EventArgs) Handles qbTimer.Tick
        ' The tick is skipped while an earlier check or either sync thread is still running.
        If qbConnCheckThread IsNot Nothing AndAlso qbConnCheckThread.IsAlive Then Exit Sub
        If allSyncThread IsNot Nothing AndAlso allSyncThread.IsAlive Then Exit Sub
        If singleSyncThread IsNot Nothing AndAlso singleSyncThread.IsAlive Then Exit Sub
        ' A check-in stops the ping timer when QuickBooks is closed; it runs again once QuickBooks answers.
        qbConnCheckThread = New Thread(Sub()
                                           ' The check runs on the worker thread. setPingTimer
                                           ' then marshals to the UI thread to restart the ping
                                           ' timer once QuickBooks answers and the user is
                                           ' authenticated.
                                           If checkQBConnection.CheckQuickBooksConnection(True) AndAlso syncMain.Authenticated AndAlso Not pingTimer.IsEnabled Then setPingTimer(True)
                                       End Sub) With {.IsBackground = True}
        qbConnCheckThread.Start()
    End Sub

    'Tray: closing the window or minimizing it leaves the program in the tray; Exit there ends it.
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Closing is cancelled unless closeFinal set the flag. The window is minimized instead,
        ' and StateChanged then hides it.
        If Not blnClosefinal Then
            e.Cancel = True
            WindowState = System.Windows.WindowState.Minimized
        Else
            ' The final close hides and disposes the tray icon and closes the QuickBooks
            ' connections.
            m_NotifyIcon.Visible = False
            m_NotifyIcon.Dispose()
            syncMain.closeQBConnections()
        End If
    End Sub

    Private Sub MainWindow_StateChanged(sender As Object, e As EventArgs) Handles Me.StateChanged
        ' Hide takes the window off the taskbar, so the tray icon is the way back to it.
        If WindowState = System.Windows.WindowState.Minimized Then Hide()
    End Sub

    Private Sub m_NotifyIcon_DoubleClick(sender As Object, e As EventArgs) Handles m_NotifyIcon.DoubleClick
        showFromTray()
    End Sub

    Private Sub showFromTray()
        ' Show is needed because the window was hidden. Normal undoes the minimize, and Activate
        ' brings the window to the front.
        Show()
        WindowState = System.Windows.WindowState.Normal
        Activate()
    End Sub

    Private Sub closeFinal()
        ' The flag must be set before Close, because the Closing handler reads it.
        blnClosefinal = True
        Close()
    End Sub

    ''' <summary>
    ''' A brush made on a worker thread is frozen there, so the UI thread may use it.
    ''' </summary>
    Private Shared Function frozen(color As Brush) As Brush
        ' Only a brush that can be frozen and is not yet frozen is frozen. Already-frozen brushes,
        ' such as the shared Brushes values, and Nothing pass through unchanged. Freezing happens
        ' on the calling thread, before the brush is handed to the UI thread.
        If color IsNot Nothing AndAlso color.CanFreeze AndAlso Not color.IsFrozen Then color.Freeze()
        Return color
    End Function

    'Setters: each re-runs itself on the UI thread when called from another thread.
    Public Sub setTextBlockAttr(ctrl As TextBlock, vis As Visibility, text As String, color As Brush)
        ' On a worker thread CheckAccess is False, so Invoke re-runs this same method on the UI
        ' thread and blocks until it finishes. There CheckAccess is True and the Else branch sets
        ' the control.
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setTextBlockAttrHandler, ctrl, vis, text, frozen(color))
        Else
            ctrl.Visibility = vis
            ctrl.Text = text
            ctrl.Foreground = color
        End If
    End Sub

    Public Sub setMDIconAttr(ctrl As PackIcon, kind As PackIconKind, color As Brush, vis As Visibility)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setMDIconAttrHandler, ctrl, kind, frozen(color), vis)
        Else
            ctrl.Kind = kind
            ctrl.Foreground = color
            ctrl.Visibility = vis
        End If
    End Sub

    Public Sub setProgressBarAttr(ctrl As ProgressBar, value As Integer, max As Integer, vis As Visibility, color As Brush)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setProgressBarAttrHandler, ctrl, value, max, vis, frozen(color))
        Else
            ctrl.Maximum = max
            ctrl.Value = value
            ctrl.Visibility = vis
            ctrl.Foreground = color
        End If
    End Sub

    Public Sub setVisPrg(prg As ProgressBar, vis As Visibility)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setVisPrgHandler, prg, vis)
        Else
            prg.Visibility = vis
        End If
    End Sub

    Public Sub setVisBtn(btn As Button, vis As Visibility)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setVisBtnHandler, btn, vis)
        Else
            btn.Visibility = vis
        End If
    End Sub

    Public Sub setEnabledBtn(btn As Button, enabled As Boolean)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setEnabledBtnHandler, btn, enabled)
        Else
            btn.IsEnabled = enabled
        End If
    End Sub

    Public Sub setQBPendingBadge(btn As Button, vis As Visibility, count As Integer)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setQBPendingBadgeHandler, btn, vis, count)
        Else
            ' The count is shown as the button's text. The caller decides visibility.
            btn.Content = count.ToString
            btn.Visibility = vis
        End If
    End Sub

    ''' <summary>
    ''' Shows the portal's pending inbound adds and updates on the Adds and Updates badges.
    ''' </summary>
    Public Sub SetPendingBadges()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(SetPendingBadgesHandler)
        Else
            ' Only elements with inbound data get badges. Button names are built from capElement
            ' of the element name: if it gives "Customer", the buttons are badgeCustomerAdds and
            ' badgeCustomerUpdates. A count of zero hides the badge but keeps its layout space.
            For Each de In syncMain.dataElements.Values
                If de.hasInbound Then
                    Dim el As String = syncMain.capElement(de.name)
                    setQBPendingBadge(getButton("badge" & el & "Adds"), If(de.inboundAdds > 0, Visibility.Visible, Visibility.Hidden), de.inboundAdds)
                    setQBPendingBadge(getButton("badge" & el & "Updates"), If(de.inboundUpdates > 0, Visibility.Visible, Visibility.Hidden), de.inboundUpdates)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' A card with a pending sync job is tinted.
    ''' </summary>
    Public Sub setCardBackground(card As Card, pending As Boolean)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setCardBackgroundHandler, card, pending)
        Else
            If pending Then
                ' BrushConverter parses the hex string into a new brush on each call. White
                ' restores the card when nothing is pending.
                card.Background = New BrushConverter().ConvertFromString("#DBE5ED")
            Else
                card.Background = Brushes.White
            End If
        End If
    End Sub

    Public Sub enableSyncControls()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(enableSyncControlsDeleg)
        Else
            ' Enabling and disabling share setSyncControls, which must run on the UI thread.
            setSyncControls(True)
        End If
    End Sub

    Public Sub disableSyncControls()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(disableSyncControlsDeleg)
        Else
            setSyncControls(False)
        End If
    End Sub

    ''' <summary>
    ''' The full sync button and, for the types enabled on the account, each card's sync and
    ''' set-last-sync buttons.
    ''' </summary>
    Private Sub setSyncControls(enabled As Boolean)
        btnStartSync.IsEnabled = enabled
        For Each de In syncMain.dataElements.Values
            Dim el As String = syncMain.capElement(de.name)
            ' A card's buttons are enabled only when enabling and when that data type is enabled
            ' on the account. Disabling turns every one off. Each data element needs buttons named
            ' btn{X}Sync and btn{X}SetLastSync, otherwise getButton returns Nothing.
            getButton("btn" & el & "Sync").IsEnabled = enabled And de.isEnabled
            getButton("btn" & el & "SetLastSync").IsEnabled = enabled And de.isEnabled
        Next
    End Sub

    Public Sub enablePrimaryControls()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(enablePrimaryControlsDeleg)
        Else
            primaryTopControls.IsEnabled = True
        End If
    End Sub

    Public Sub disablePrimaryControls()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(disablePrimaryControlsDeleg)
        Else
            primaryTopControls.IsEnabled = False
        End If
    End Sub

    Public Sub setQBSyncStatus(status As String)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setQBSyncStatusDeleg, status)
        Else
            qbSyncStatus.Text = status
            ' The match is case-sensitive. "active" is green, "paused" is orange, and anything
            ' else, even "Active", is red.
            Select Case status
                Case "active" : qbSyncStatus.Foreground = Brushes.Green
                Case "paused" : qbSyncStatus.Foreground = Brushes.DarkOrange
                Case Else : qbSyncStatus.Foreground = Brushes.Red
            End Select
        End If
    End Sub

    Public Sub setQBSyncPauseText(title As String, content As String)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setQBSyncPauseTextDeleg, title, content)
        Else
            ' The title and content are kept in syncMain as well as shown on the portal
            ' maintenance card.
            syncMain.qbSyncPausedTitle = title
            syncMain.qbSyncPausedContent = content
            portalMaintTitle.Text = title
            portalMaintContent.Text = content
        End If
    End Sub

    Public Sub setPortalConnectStatus(status As String)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setPortalConnectStatusDeleg, status)
        Else
            portalConnectStatus.Text = status
            ' LCase makes "Connected" or "CONNECTED" green. Any other status is red.
            portalConnectStatus.Foreground = If(LCase(status) = "connected", Brushes.Green, Brushes.Red)
        End If
    End Sub

    Public Sub setQBConnectStatus(status As String)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setQBConnStatus, status)
        Else
            qbConnectStatus.Text = status
            qbConnectStatus.Foreground = If(LCase(status) = "connected", Brushes.Green, Brushes.Red)
        End If
    End Sub

    Public Sub showPortalConnectBusy()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(showPortalConnectBusyDeleg)
        Else
            portalConnectBusy.Visibility = Visibility.Visible
        End If
    End Sub

    Public Sub hidePortalConnectBusy()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(hidePortalConnectBusyDeleg)
        Else
            ' Busy indicators use Hidden, so they keep their space. The cards below use Collapsed,
            ' which frees it.
            portalConnectBusy.Visibility = Visibility.Hidden
        End If
    End Sub

    Public Sub showQBConnectBusy()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(showQBConnectBusyDeleg)
        Else
            qbConnectBusy.Visibility = Visibility.Visible
        End If
    End Sub

    Public Sub hideQBConnectBusy()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(hideQBConnectBusyDeleg)
        Else
            qbConnectBusy.Visibility = Visibility.Hidden
        End If
    End Sub

    Public Sub showCardQBConnectFail()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(showCardQBConnectFailDeleg)
        Else
            cardQBConnectFail.Visibility = Visibility.Visible
        End If
    End Sub

    Public Sub hideCardQBConnectFail()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(hideCardQBConnectFailDeleg)
        Else
            cardQBConnectFail.Visibility = Visibility.Collapsed
        End If
    End Sub

    Public Sub showCardPortalConnectFail()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(showCardPortalConnectFailDeleg)
        Else
            cardPortalConnectFail.Visibility = Visibility.Visible
        End If
    End Sub

    Public Sub hideCardPortalConnectFail()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(hideCardPortalConnectFailDeleg)
        Else
            cardPortalConnectFail.Visibility = Visibility.Collapsed
        End If
    End Sub

    Public Sub showCardPortalMaint()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(showCardPortalMaintDeleg)
        Else
            cardPortalMaint.Visibility = Visibility.Visible
        End If
    End Sub

    Public Sub hideCardPortalMaint()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(hideCardPortalMaintDeleg)
        Else
            cardPortalMaint.Visibility = Visibility.Collapsed
        End If
    End Sub

    Public Sub enableErrorDisplay()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(enableErrorDisplayDeleg)
        Else
            errorConditions.Visibility = Visibility.Visible
        End If
    End Sub

    Public Sub disableErrorDisplay()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(disableErrorDisplayDeleg)
        Else
            errorConditions.Visibility = Visibility.Collapsed
        End If
    End Sub

    Public Sub SetSyncStatusContent(content As String)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(SetSyncStatusContentHandler, content)
        Else
            syncServerMessage.Text = content
        End If
    End Sub

    Public Sub setAppTitleText(text As String)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setAppTitleTextHandler, text)
        Else
            txtAppTitle.Text = text
        End If
    End Sub

    Public Sub setWindowTitle(title As String)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setWindowTitleHandler, title)
        Else
            Me.Title = title
            ' The tray icon text takes at most 63 characters, so Left cuts a longer title; an
            ' 80-character title keeps its first 63. A shorter title is used whole.
            m_NotifyIcon.Text = Microsoft.VisualBasic.Left(title, 63)
        End If
    End Sub

    Public Sub ShowleftFlyout()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(ShowleftFlyoutDeleg)
        Else
            LeftFlyout.IsOpen = True
        End If
    End Sub

    Public Sub HideleftFlyout()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(HideleftFlyoutDeleg)
        Else
            LeftFlyout.IsOpen = False
        End If
    End Sub

    ''' <summary>
    ''' seconds sets the interval as well; without it the ping runs every minute.
    ''' </summary>
    Public Sub setPingTimer(enabled As Boolean, Optional seconds As Integer = 60)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setPingTimerHandler, enabled, seconds)
        Else
            ' The interval is set on every call, so a call without seconds resets it to 60. For
            ' example, setPingTimer(True, 300) followed by setPingTimer(True) returns the ping to
            ' once a minute.
            pingTimer.Interval = TimeSpan.FromSeconds(seconds)
            pingTimer.IsEnabled = enabled
        End If
    End Sub

    Public Sub setQBPollTimer(enabled As Boolean)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setQBPollTimerHandler, enabled)
        Else
            qbTimer.IsEnabled = enabled
        End If
    End Sub

    Public Sub setCheckboxChecked(ctrl As CheckBox, checked As Boolean)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setCheckboxCheckedHandler, ctrl, checked)
        Else
            ctrl.IsChecked = checked
        End If
    End Sub

    'Live log: newest line first, at most 500 lines.
    Public Sub addLiveLogItem(message As String)
        If Not Dispatcher.CheckAccess() Then
            ' BeginInvoke queues the line without blocking the logging thread. This method does
            ' not cap the list; purgeLiveLog trims it.
            Dispatcher.BeginInvoke(addLogItem, message)
        Else
            listView1.Items.Insert(0, "[" & Now.ToString & "] " & message)
        End If
    End Sub

    Public Sub purgeLiveLog()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(purgeLiveLogHandler)
        Else
            ' Removal starts from the end, where the oldest lines are. With 503 items, the last 3
            ' go.
            While listView1.Items.Count > 500
                listView1.Items.RemoveAt(listView1.Items.Count - 1)
            End While
        End If
    End Sub

    'Getters by element name; Invoke returns the value from the UI thread.
    Public Function getTextBlock(name As String) As TextBlock
        ' Invoke returns Object, which is converted to the return type. FindName gives Nothing for
        ' an unknown name.
        If Not Dispatcher.CheckAccess() Then Return Dispatcher.Invoke(getTextBlockHandler, name)
        Return FindName(name)
    End Function

    Public Function getButton(name As String) As Button
        If Not Dispatcher.CheckAccess() Then Return Dispatcher.Invoke(getButtonHandler, name)
        Return FindName(name)
    End Function

    Public Function getPackIcon(name As String) As PackIcon
        If Not Dispatcher.CheckAccess() Then Return Dispatcher.Invoke(getPackIconHandler, name)
        Return FindName(name)
    End Function

    Public Function getProgressBar(name As String) As ProgressBar
        If Not Dispatcher.CheckAccess() Then Return Dispatcher.Invoke(getProgressBarHandler, name)
        Return FindName(name)
    End Function

    Public Function getCard(name As String) As Card
        If Not Dispatcher.CheckAccess() Then Return Dispatcher.Invoke(getCardHandler, name)
        Return FindName(name)
    End Function

    Public Function getButtonEnabledState(name As String) As Boolean
        If Not Dispatcher.CheckAccess() Then Return Dispatcher.Invoke(getButtonEnabledStateHandler, name)
        ' The name must exist and be a Button, otherwise reading IsEnabled fails.
        Return CType(FindName(name), Button).IsEnabled
    End Function

    Public Function getSelectedTabIndex() As Integer
        If Not Dispatcher.CheckAccess() Then Return Dispatcher.Invoke(getSelectedTabIndexHandler)
        ' SelectedIndex is -1 when no tab is selected.
        Return tabablzControl.SelectedIndex
    End Function

    'Scheduler controls by name
    Public Sub setActiveTab(name As String, index As Integer)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setActiveTabHandler, name, index)
        Else
            ' Casting to Selector lets one setter serve any control with a SelectedIndex, such as
            ' a tab or combo box.
            CType(FindName(name), Primitives.Selector).SelectedIndex = index
        End If
    End Sub

    Public Sub setRadioButtonChecked(name As String, checked As Boolean)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setRadioButtonCheckedHandler, name, checked)
        Else
            CType(FindName(name), RadioButton).IsChecked = checked
        End If
    End Sub

    Public Sub setComboBoxIsSelected(name As String, selected As Boolean)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setComboBoxisSelectedHandler, name, selected)
        Else
            ' Setting IsSelected on the item selects it within its combo box.
            CType(FindName(name), ComboBoxItem).IsSelected = selected
        End If
    End Sub

    Public Function getComboBoxIsSelected(name As String) As Boolean
        If Not Dispatcher.CheckAccess() Then Return Dispatcher.Invoke(getComboBoxisSelectedHandler, name)
        Return CType(FindName(name), ComboBoxItem).IsSelected
    End Function

    ''' <summary>
    ''' Reads a TextBox or a MaskedTextBox (time1 to time5) by name.
    ''' </summary>
    Public Function getTextBoxValue(name As String) As String
        If Not Dispatcher.CheckAccess() Then Return Dispatcher.Invoke(getTextBoxValueHandler, name)
        ' A MaskedTextBox passes this cast because it derives from TextBox.
        Return CType(FindName(name), TextBox).Text
    End Function

    Public Sub setTextBoxValue(name As String, value As String)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setTextBoxValueHandler, name, value)
        Else
            CType(FindName(name), TextBox).Text = value
        End If
    End Sub

    Public Sub setMaskedTextBoxValue(name As String, value As String)
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setMaskedTextBoxValueHandler, name, value)
        Else
            ' The name must refer to a MaskedTextBox, or the cast fails.
            CType(FindName(name), Xceed.Wpf.Toolkit.MaskedTextBox).Text = value
        End If
    End Sub
End Class
End Namespace
