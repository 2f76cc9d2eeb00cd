Imports System.Windows.Threading
Imports MahApps.Metro.Controls
Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.Windows.Controls
Imports System.Threading
Imports MaterialDesignThemes.Wpf
Imports MaterialDesignColors
Imports Newtonsoft.Json
Imports System.Drawing
Imports Dragablz

Namespace LordeVo
Partial Public Class MainWindow : Inherits MetroWindow
    ''' <summary>
    ''' Class-level Dim declarations in this class are Private, the same as the Private fields here.
    ''' </summary>
    Private fadeOutAnimation As DoubleAnimation
    Private fadeInAnimation As DoubleAnimation
    Private winStateChanging As Boolean
    ''' <summary>
    ''' DispatcherTimer ticks run on the UI thread that created the timer. That lets a Tick handler
    ''' update controls directly, but a slow check inside a Tick freezes the window. Work such as
    ''' the connectivity checks belongs on a worker thread, not in the Tick itself.
    ''' </summary>
    Dim WithEvents timer1 As DispatcherTimer
    Dim WithEvents pingTimer As DispatcherTimer        'checks connectivity to QB and Web Portal
    Dim WithEvents qbTimer As DispatcherTimer
    Dim WithEvents autoSyncTimer As DispatcherTimer    'triggers timed syncs
    Dim WithEvents autoSyncCountdownTimer As DispatcherTimer
    Dim WithEvents syncScheduleSaveMessageTimer As DispatcherTimer
    ''' <summary>
    ''' This is a DateTime value type, so it holds DateTime.MinValue until it is first assigned, not
    ''' Nothing. Code that shows or compares it before a schedule is set sees that minimum value.
    ''' </summary>
    Public nextAutoSync As DateTime
    ''' <summary>
    ''' This is a Windows Forms component used inside a WPF window. Its icon stays registered in the
    ''' tray until it is hidden or disposed, so it must be cleaned up on every exit path. Both
    ''' System.Drawing and System.Windows are imported, so names such as Point and Size exist in
    ''' both and have to be written fully qualified in this class.
    ''' </summary>
    Private WithEvents m_NotifyIcon As System.Windows.Forms.NotifyIcon ' NOTIFY ICON
    Dim blnClosefinal As Boolean
    ''' <summary>
    ''' A Thread object is foreground by default. A sync thread started from one of these fields
    ''' keeps the process running after the window closes unless IsBackground is set. A field keeps
    ''' its Thread reference after the thread finishes, so a non-Nothing field does not mean work is
    ''' still running; check IsAlive instead.
    ''' </summary>
    Dim threadWorker1 As Thread
    Dim pingThread As Thread
    Dim qbConnCheckThread As Thread
    Dim allSyncThread As Thread
    Dim singleSyncThread As Thread
    Dim actSyncThread As Thread
    Dim cusSyncThread As Thread
    Dim invSyncThread As Thread

    ''' <summary>
    ''' WPF controls may only be touched from the thread that created them. Any of these callbacks
    ''' that reads or writes a control throws InvalidOperationException if a sync or ping thread
    ''' calls it directly. From those threads, it has to be run through the window's Dispatcher. The
    ''' get-style callbacks return control state, so they need a blocking Invoke rather than
    ''' BeginInvoke to get a value back.
    ''' </summary>
    Private setAppTitleTextHandler As setAppTitleTextDelegate
    Private getSelectedTabIndexHandler As getSelectedTabIndexDelegate
    Private SetStatusBoxHandler As SetStatsBoxDelegate
    Private SetSyncStatusContentHandler As SetSyncStatusContentDelegate
    Private setPingTimerHandler As setPingTimerDelegate
    Private resetAutoSyncHandler As resetAutoSyncDelegate
    Private pauseAutoSyncTimersHandler As pauseAutoSyncTimersDelegate
    Private setQBPollTimerHandler As setQBPollTimerDelegate
    Private setTextBlockAttrHandler As setTextBlockAttrDelegate
    Private setTextBlockFontSizeHandler As setTextBlockFontSizeDelegate
    Private setTextBoxValueHandler As setTextBoxValueDelegate
    Private getTextBoxValueHandler As getTextBoxValueDelegate
    Private setMaskedTextBoxValueHandler As setMaskedTextBoxValueDelegate
    Private setCurrCompanyFileLabelHandler As setCurrCompanyFileLabelDelegate
    Private setProgressBarAttrHandler As setProgressBarAttrDelegate
    Private setMDIconAttrHandler As setMDIconAttrDelegate
    Private setWindowTitleHandler As setWindowTitleDelegate
    Private getButtonEnabledStateHandler As getButtonEnabledStateDelegate
    Private getButtonHandler As getButtonDelegate
    Private getCardHandler As getCardDelegate
    Private getProgressBarHandler As getProgressBarDelegate
    Private getRadioButtonHandler As getRadioButtonDelegate
    Private setRadioButtonCheckedHandler As setRadioButtonCheckedDelegate
    Private getRadioButtonCheckedHandler As getRadioButtonCheckedDelegate
    Private setActiveTabHandler As setActiveTabDelegate
    Private setGridEnabledHandler As setGridEnabledDelegate
    Private setComboBoxisSelectedHandler As setComboBoxIsSelectedDelegate
    Private setCheckboxCheckedHandler As setCheckboxCheckedDelegate
    Private getComboBoxisSelectedHandler As getComboBoxIsSelectedDelegate
    Private getTextBlockHandler As getTextBlockDelegate
    Private getPackIconHandler As getPackIconDelegate
    Private setLastSyncDataHandler As setLastSyncDataDelegate
    Private addLogItem As addLogItemDelegate
    Private purgeLiveLogHandler As purgeLiveLogDelegate
    Private quitApp As quitAppDelegate
    Private showErrMessage As showErrorMessageDelegate
    Private setQBConnStatus As setQBConnectStatusDelegate
    Private enableErrorDisplayDeleg As enableErrorDisplayDelegate
    Private disableErrorDisplayDeleg As disableErrorDisplayDelegate
    Private showCardQBConnectFailDeleg As showCardQBConnectFailDelegate
    Private hideCardQBConnectFailDeleg As hideCardQBConnectFailDelegate
    Private showCardPortalConnectFailDeleg As showCardPortalConnectFailDelegate
    Private hideCardPortalConnectFailDeleg As hideCardPortalConnectFailDelegate
    Private showCardPortalMaintDeleg As showCardPortalMaintDelegate
    Private hideCardPortalMaintDeleg As hideCardPortalMaintDelegate
    Private setQBSyncPauseTextDeleg As setQBSyncPauseTextDelegate
    Private ShowleftFlyoutDeleg As ShowleftFlyoutDelegate
    Private HideleftFlyoutDeleg As HideleftFlyoutDelegate
    Private setSyncStateHandler As setSyncStateDelegate
    Private enablePrimaryControlsDeleg As enablePrimaryControlsDelegate
    Private disablePrimaryControlsDeleg As disablePrimaryControlsDelegate
    Private enableSyncControlsDeleg As enableSyncControlsDelegate
    Private disableSyncControlsDeleg As disableSyncControlsDelegate
    Private setServiceInactiveDeleg As setServiceInactiveStateDelegate
    Private setServiceActiveDeleg As setServiceActiveStateDelegate
    Private showQBConnectBusyDeleg As showQBConnectBusyDelegate
    Private hideQBConnectBusyDeleg As hideQBConnectBusyDelegate
    Private setPortalConnectStatusDeleg As setPortalConnectStatusDelegate
    Private setQBSyncStatusDeleg As setQBSyncStatusDelegate
    Private showPortalConnectBusyDeleg As showPortalConnectBusyDelegate
    Private hidePortalConnectBusyDeleg As hidePortalConnectBusyDelegate
    Private setVisBtnlHandler As setVisBtnlDelegate
    Private setEnabledBtnHandler As setEnabledBtnDelegate
    Private setVisPrglHandler As setVisPrglDelegate
    Private setVisTextBlockHandler As setVisTextBlockDelegate
    Private setVisLabelHandler As setVisLabelDelegate
    Private setCardBackgroundHandler As setCardBackgroundDelegate
    Private SetPendingBadgesHandler As SetPendingBadgesDelegate
    Private setQBPendingBadgeHandler As setQBPendingBadgeDelegate
    Friend WithEvents LeftFlyout As Flyout
    Friend WithEvents currCoFile As TextBlock
    Friend WithEvents MenuToggleButton As Primitives.ToggleButton
    Friend WithEvents txtAppTitle As TextBlock
    Friend WithEvents tabablzControl As TabablzControl
    Friend WithEvents errorConditions As Grid
    Friend WithEvents cardQBConnectFail As Card
    Friend WithEvents cardPortalConnectFail As Card
    Friend WithEvents btnPortalConnectRetry As Button
    Friend WithEvents btnDisplaySyncKey As Button
    Friend WithEvents cardPortalMaint As Card
    Friend WithEvents portalMaintTitle As TextBlock
    Friend WithEvents portalMaintContent As TextBlock
    Friend WithEvents primaryTopControls As Grid
    ''' <summary>
    ''' These members are Public, so other classes can reach them directly. The UI-thread rule still
    ''' applies to every such access.
    ''' </summary>
    Public WithEvents btnStartSync As Button
    Friend WithEvents chkAutoSync As CheckBox
    Friend WithEvents txtNextSync As TextBlock
    Friend WithEvents txtNextSync2 As TextBlock
    ''' <summary>
    ''' Public for the same reason as btnStartSync, and the same UI-thread rule applies.
    ''' </summary>
    Public WithEvents btnCancelSyncJob As Button
    Private WithEvents lblStatus2 As TextBox
    Public WithEvents updateAvailable As TextBlock
    Friend WithEvents btnUpdateVersion As Button
    Friend WithEvents dataSyncElements As Grid
    ''' <summary>
    ''' Each sync category below repeats the same set of elements: a card, a sync button, a
    ''' set-last-sync button, a last-sync label and display, Adds/Updates/Mods badges, a progress
    ''' bar, a status icon and status text. Adding a category means declaring the full set with the
    ''' same naming pattern. The customer, invoice, payment and bill cards also declare a second
    ''' progress bar.
    ''' </summary>
    Private WithEvents cardAct As Card
    Private WithEvents btnActSync As Button
    Private WithEvents btnActSetLastSync As Button
    Private WithEvents actLastSyncLabel As TextBlock
    Private WithEvents actLastSyncDisplay As TextBlock
    Private WithEvents badgeActAdds As Button
    Private WithEvents badgeActUpdates As Button
    Private WithEvents badgeActMods As Button
    Private WithEvents actPrg As ProgressBar
    Private WithEvents actProcIcon As PackIcon
    Private WithEvents actProcStatusText As TextBlock
    Private WithEvents cardCtp As Card
    Private WithEvents btnCtpSync As Button
    Private WithEvents btnCtpSetLastSync As Button
    Private WithEvents ctpLastSyncLabel As TextBlock
    Private WithEvents ctpLastSyncDisplay As TextBlock
    Private WithEvents badgeCtpAdds As Button
    Private WithEvents badgeCtpUpdates As Button
    Private WithEvents badgeCtpMods As Button
    Private WithEvents ctpPrg As ProgressBar
    Private WithEvents ctpProcIcon As PackIcon
    Private WithEvents ctpProcStatusText As TextBlock
    Private WithEvents cardCus As Card
    Private WithEvents btnCusSync As Button
    Private WithEvents btnCusSetLastSync As Button
    Private WithEvents cusLastSyncLabel As TextBlock
    Private WithEvents cusLastSyncDisplay As TextBlock
    Private WithEvents badgeCusAdds As Button
    Private WithEvents badgeCusUpdates As Button
    Private WithEvents badgeCusMods As Button
    Private WithEvents cusPrg As ProgressBar
    Private WithEvents cusProcIcon As PackIcon
    Private WithEvents cusProcStatusText As TextBlock
    Private WithEvents pbarCus As ProgressBar
    Private WithEvents cardEmp As Card
    Private WithEvents btnEmpSync As Button
    Private WithEvents btnEmpSetLastSync As Button
    Private WithEvents empLastSyncLabel As TextBlock
    Private WithEvents empLastSyncDisplay As TextBlock
    Private WithEvents badgeEmpAdds As Button
    Private WithEvents badgeEmpUpdates As Button
    Private WithEvents badgeEmpMods As Button
    Private WithEvents empPrg As ProgressBar
    Private WithEvents empProcIcon As PackIcon
    Private WithEvents empProcStatusText As TextBlock
    Private WithEvents cardVen As Card
    Private WithEvents btnVenSync As Button
    Private WithEvents btnVenSetLastSync As Button
    Private WithEvents venLastSyncLabel As TextBlock
    Private WithEvents venLastSyncDisplay As TextBlock
    Private WithEvents badgeVenAdds As Button
    Private WithEvents badgeVenUpdates As Button
    Private WithEvents badgeVenMods As Button
    Private WithEvents venPrg As ProgressBar
    Private WithEvents venProcIcon As PackIcon
    Private WithEvents venProcStatusText As TextBlock
    Private WithEvents cardItm As Card
    Private WithEvents btnItmSync As Button
    Private WithEvents btnItmSetLastSync As Button
    Private WithEvents itmLastSyncLabel As TextBlock
    Private WithEvents itmLastSyncDisplay As TextBlock
    Private WithEvents badgeItmAdds As Button
    Private WithEvents badgeItmUpdates As Button
    Private WithEvents badgeItmMods As Button
    Private WithEvents itmPrg As ProgressBar
    Private WithEvents itmProcIcon As PackIcon
    Private WithEvents itmProcStatusText As TextBlock
    Private WithEvents cardCls As Card
    Private WithEvents btnClsSync As Button
    Private WithEvents btnClsSetLastSync As Button
    Private WithEvents clsLastSyncLabel As TextBlock
    Private WithEvents clsLastSyncDisplay As TextBlock
    Private WithEvents badgeClsAdds As Button
    Private WithEvents badgeClsUpdates As Button
    Private WithEvents badgeClsMods As Button
    Private WithEvents clsPrg As ProgressBar
    Private WithEvents clsProcIcon As PackIcon
    Private WithEvents clsProcStatusText As TextBlock
    Private WithEvents cardPmd As Card
    Private WithEvents btnPmdSync As Button
    Private WithEvents btnPmdSetLastSync As Button
    Private WithEvents pmdLastSyncLabel As TextBlock
    Private WithEvents pmdLastSyncDisplay As TextBlock
    Private WithEvents badgePmdAdds As Button
    Private WithEvents badgePmdUpdates As Button
    Private WithEvents badgePmdMods As Button
    Private WithEvents pmdPrg As ProgressBar
    Private WithEvents pmdProcIcon As PackIcon
    Private WithEvents pmdProcStatusText As TextBlock
    Private WithEvents cardTrm As Card
    Private WithEvents btnTrmSync As Button
    Private WithEvents btnTrmSetLastSync As Button
    Private WithEvents trmLastSyncLabel As TextBlock
    Private WithEvents trmLastSyncDisplay As TextBlock
    Private WithEvents badgeTrmAdds As Button
    Private WithEvents badgeTrmUpdates As Button
    Private WithEvents badgeTrmMods As Button
    Private WithEvents trmPrg As ProgressBar
    Private WithEvents trmProcIcon As PackIcon
    Private WithEvents trmProcStatusText As TextBlock
    Private WithEvents cardTax As Card
    Private WithEvents btnTaxSync As Button
    Private WithEvents btnTaxSetLastSync As Button
    Private WithEvents taxLastSyncLabel As TextBlock
    Private WithEvents taxLastSyncDisplay As TextBlock
    Private WithEvents badgeTaxAdds As Button
    Private WithEvents badgeTaxUpdates As Button
    Private WithEvents badgeTaxMods As Button
    Private WithEvents taxPrg As ProgressBar
    Private WithEvents taxProcIcon As PackIcon
    Private WithEvents taxProcStatusText As TextBlock
    Private WithEvents cardInv As Card
    Private WithEvents btnInvSync As Button
    Private WithEvents btnInvSetLastSync As Button
    Private WithEvents invLastSyncLabel As TextBlock
    Private WithEvents invLastSyncDisplay As TextBlock
    Private WithEvents badgeInvAdds As Button
    Private WithEvents badgeInvUpdates As Button
    Private WithEvents badgeInvMods As Button
    Private WithEvents invPrg As ProgressBar
    Private WithEvents invProcIcon As PackIcon
    Private WithEvents invProcStatusText As TextBlock
    Private WithEvents pbarInv As ProgressBar
    Private WithEvents cardSal As Card
    Private WithEvents btnSalSync As Button
    Private WithEvents btnSalSetLastSync As Button
    Private WithEvents salLastSyncLabel As TextBlock
    Private WithEvents salLastSyncDisplay As TextBlock
    Private WithEvents badgeSalAdds As Button
    Private WithEvents badgeSalUpdates As Button
    Private WithEvents badgeSalMods As Button
    Private WithEvents salPrg As ProgressBar
    Private WithEvents salProcIcon As PackIcon
    Private WithEvents salProcStatusText As TextBlock
    Private WithEvents cardOrd As Card
    Private WithEvents btnOrdSync As Button
    Private WithEvents btnOrdSetLastSync As Button
    Private WithEvents ordLastSyncLabel As TextBlock
    Private WithEvents ordLastSyncDisplay As TextBlock
    Private WithEvents badgeOrdAdds As Button
    Private WithEvents badgeOrdUpdates As Button
    Private WithEvents badgeOrdMods As Button
    Private WithEvents ordPrg As ProgressBar
    Private WithEvents ordProcIcon As PackIcon
    Private WithEvents ordProcStatusText As TextBlock
    Private WithEvents cardPay As Card
    Private WithEvents btnPaySync As Button
    Private WithEvents btnPaySetLastSync As Button
    Private WithEvents payLastSyncLabel As TextBlock
    Private WithEvents payLastSyncDisplay As TextBlock
    Private WithEvents badgePayAdds As Button
    Private WithEvents badgePayUpdates As Button
    Private WithEvents badgePayMods As Button
    Private WithEvents payPrg As ProgressBar
    Private WithEvents payProcIcon As PackIcon
    Private WithEvents payProcStatusText As TextBlock
    Private WithEvents pbarPay As ProgressBar
    Private WithEvents cardCrd As Card
    Private WithEvents btnCrdSync As Button
    Private WithEvents btnCrdSetLastSync As Button
    Private WithEvents crdLastSyncLabel As TextBlock
    Private WithEvents crdLastSyncDisplay As TextBlock
    Private WithEvents badgeCrdAdds As Button
    Private WithEvents badgeCrdUpdates As Button
    Private WithEvents badgeCrdMods As Button
    Private WithEvents crdPrg As ProgressBar
    Private WithEvents crdProcIcon As PackIcon
    Private WithEvents crdProcStatusText As TextBlock
    Private WithEvents cardChk As Card
    Private WithEvents btnChkSync As Button
    Private WithEvents btnChkSetLastSync As Button
    Private WithEvents chkLastSyncLabel As TextBlock
    Private WithEvents chkLastSyncDisplay As TextBlock
    Private WithEvents badgeChkAdds As Button
    Private WithEvents badgeChkUpdates As Button
    Private WithEvents badgeChkMods As Button
    Private WithEvents chkPrg As ProgressBar
    Private WithEvents chkProcIcon As PackIcon
    Private WithEvents chkProcStatusText As TextBlock
    Private WithEvents cardBil As Card
    Private WithEvents btnBilSync As Button
    Private WithEvents btnBilSetLastSync As Button
    Private WithEvents bilLastSyncLabel As TextBlock
    Private WithEvents bilLastSyncDisplay As TextBlock
    Private WithEvents badgeBilAdds As Button
    Private WithEvents badgeBilUpdates As Button
    Private WithEvents badgeBilMods As Button
    Private WithEvents bilPrg As ProgressBar
    Private WithEvents bilProcIcon As PackIcon
    Private WithEvents bilProcStatusText As TextBlock
    Private WithEvents pbarBil As ProgressBar
    Private WithEvents cardJrn As Card
    Private WithEvents btnJrnSync As Button
    Private WithEvents btnJrnSetLastSync As Button
    Private WithEvents jrnLastSyncLabel As TextBlock
    Private WithEvents jrnLastSyncDisplay As TextBlock
    Private WithEvents badgeJrnAdds As Button
    Private WithEvents badgeJrnUpdates As Button
    Private WithEvents badgeJrnMods As Button
    Private WithEvents jrnPrg As ProgressBar
    Private WithEvents jrnProcIcon As PackIcon
    Private WithEvents jrnProcStatusText As TextBlock
    ''' <summary>
    ''' The scheduler controls below feed the automatic sync timers. Changing the schedule while
    ''' autoSyncTimer is running means resetting that timer, or the old interval stays in effect.
    ''' </summary>
    Friend WithEvents schedulerGrid As Grid
    Friend WithEvents autoSyncRunningWarning As TextBlock
    Friend WithEvents scheduleSaveResult As TextBlock
    Friend WithEvents lblScheduleType As TextBlock
    Private WithEvents syncScheduleType As GroupBox
    Private WithEvents syncTypeInterval As RadioButton
    Private WithEvents syncTypeSpecificTime As RadioButton
    Private WithEvents shedulerTypeTab As Dragablz.TabablzControl
    Friend WithEvents intervalTypeMinutes As ComboBoxItem
    Friend WithEvents intervalTypeHours As ComboBoxItem
    ''' <summary>
    ''' The interval is typed as free text, so it must be parsed and checked before it reaches a
    ''' DispatcherTimer. The Interval setter throws ArgumentOutOfRangeException below zero or above
    ''' Int32.MaxValue milliseconds (2,147,483,647 ms). That ceiling is about 35,791 minutes or 596
    ''' hours. For example, 600 hours is 2,160,000,000 ms, which is rejected, while 2 hours is
    ''' 7,200,000 ms.
    ''' </summary>
    Private WithEvents txtInterval As TextBox
    Private WithEvents time1 As Xceed.Wpf.Toolkit.MaskedTextBox
    Private WithEvents time2 As Xceed.Wpf.Toolkit.MaskedTextBox
    Private WithEvents time3 As Xceed.Wpf.Toolkit.MaskedTextBox
    Private WithEvents time4 As Xceed.Wpf.Toolkit.MaskedTextBox
    Private WithEvents time5 As Xceed.Wpf.Toolkit.MaskedTextBox
    Private WithEvents listView1 As ListView
    Friend WithEvents dialogErrorMessage As DialogHost
    Friend WithEvents errMessage As TextBlock
    Private WithEvents dialogSetLastSync As DialogHost
    Private WithEvents SetSyncLabel As TextBlock
    ''' <summary>
    ''' DatePicker.SelectedDate and TimePicker.SelectedTime are both nullable and stay Nothing until
    ''' the user picks a value. Handle Nothing before combining them. The date part should come from
    ''' the DatePicker and the time of day from the TimePicker, because a picked date on its own
    ''' carries a midnight time.
    ''' </summary>
    Private WithEvents lastSyncDatePicker As DatePicker
    Private WithEvents lastSyncTimePicker As MaterialDesignThemes.Wpf.TimePicker
    Private WithEvents btnSaveSyncFull As Button
    Private WithEvents btnSaveSync As Button
    Private WithEvents syncServerMessage As TextBlock
    Friend WithEvents qbConnectStatus As TextBlock
    Friend WithEvents qbConnectBusy As ProgressBar
    Friend WithEvents portalConnectStatus As TextBlock
    Friend WithEvents portalConnectBusy As ProgressBar
    Private WithEvents qbSyncStatus As TextBlock
End Class
End Namespace
