' Declares the main window's state: two fade animations, a window-state flag, six dispatcher
' timers, a tray icon, a closing flag, eight worker-thread references and a long set of delegate
' fields. The timers and the tray icon are declared WithEvents, so handlers marked with Handles
' clauses attach when an instance is assigned and detach when the field is replaced or cleared.
' DispatcherTimer raises Tick on the dispatcher thread that created it, so those handlers may
' touch controls directly. Code running on the Thread fields may not touch WPF controls, and has
' to reach them through the window's dispatcher.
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
    ''' A DoubleAnimation animates a Double-typed dependency property. Both fields stay Nothing
    ''' until assigned, so starting either one before that throws.
    ''' </summary>
    Private fadeOutAnimation As DoubleAnimation
    Private fadeInAnimation As DoubleAnimation
    ''' <summary>
    ''' A class-level Boolean starts as False.
    ''' </summary>
    Private winStateChanging As Boolean
    ''' <summary>
    ''' Dim at class level makes a field Private. Declaring it WithEvents means handlers connect
    ''' only once a timer instance is assigned.
    ''' </summary>
    Dim WithEvents timer1 As DispatcherTimer
    Dim WithEvents pingTimer As DispatcherTimer        'checks connectivity to the Web Portal
    ''' <summary>
    ''' DispatcherTimer does not start until Start is called or IsEnabled is set to True.
    ''' </summary>
    Dim WithEvents qbTimer As DispatcherTimer
    Friend WithEvents autoSyncTimer As DispatcherTimer    'triggers timed syncs
    ''' <summary>
    ''' Friend gives other types in the same assembly access to the timer, so they can start or stop
    ''' it.
    ''' </summary>
    Friend WithEvents autoSyncCountdownTimer As DispatcherTimer
    Dim WithEvents syncScheduleSaveMessageTimer As DispatcherTimer
    ''' <summary>
    ''' A DateTime field holds DateTime.MinValue until it is set. It is Public, so any code can
    ''' overwrite it.
    ''' </summary>
    Public nextAutoSync As DateTime
    ''' <summary>
    ''' This is a Windows Forms NotifyIcon used from a WPF window. Its events are raised on the
    ''' Windows Forms message loop, and it appears in the tray only once Visible is True.
    ''' </summary>
    Private WithEvents m_NotifyIcon As System.Windows.Forms.NotifyIcon ' NOTIFY ICON
    ''' <summary>
    ''' A class-level Boolean starts as False until code sets it.
    ''' </summary>
    Dim blnClosefinal As Boolean
    ''' <summary>
    ''' Each Thread field only keeps a reference. Assigning a new Thread does not stop one that is
    ''' already running.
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
    ''' Delegate fields are Nothing until assigned. Invoking one that is still Nothing throws a
    ''' NullReferenceException.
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
    ''' <summary>
    ''' This field and quitApp break the Handler/Deleg suffix pattern, but they are delegate fields
    ''' of the same kind.
    ''' </summary>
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
    ''' <summary>
    ''' A delegate bound to an instance method keeps that target object reachable for as long as the
    ''' field holds it.
    ''' </summary>
    Private setVisBtnHandler As setVisBtnDelegate
    Private setEnabledBtnHandler As setEnabledBtnDelegate
    Private setVisPrgHandler As setVisPrgDelegate
    Private setVisTextBlockHandler As setVisTextBlockDelegate
    Private setVisLabelHandler As setVisLabelDelegate
    Private setCardBackgroundHandler As setCardBackgroundDelegate
    Private SetPendingBadgesHandler As SetPendingBadgesDelegate
    ''' <summary>
    ''' This is the last field in the block. No field here has an initializer, so each one is set up
    ''' after construction.
    ''' </summary>
    Private setQBPendingBadgeHandler As setQBPendingBadgeDelegate
End Class
End Namespace
