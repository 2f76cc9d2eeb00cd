' Declares the state of the sync service's main window. Shared members hold settings,
' account-check flags and one last-sync timestamp per category, and any code in the process can
' read them through Form1 without an instance. Private fields hold the working state of a single
' window. WithEvents fields hold the controls, timers, tray icon and background worker the window
' is built from. Most categories (ACT, CUS, INV and so on) repeat as a parallel set of a
' timestamp, an update array, a progress bar, a picture box and an update label. Every member
' starts at its type default unless an initializer is shown.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.ComponentModel

Namespace AcctPortSrv
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Shared last_sync_item As String

    ''' <summary>
    ''' One timestamp per sync category. Being Shared, a single value serves the whole process
    ''' rather than each window. An unassigned Date holds Date.MinValue, so it compares earlier than
    ''' any real sync time.
    ''' </summary>
    Public Shared last_sync_act As Date
    Public Shared last_sync_cus As Date
    Public Shared last_sync_emp As Date
    Public Shared last_sync_ven As Date
    Public Shared last_sync_itm As Date
    Public Shared last_sync_cls As Date
    Public Shared last_sync_pmd As Date
    Public Shared last_sync_trm As Date
    Public Shared last_sync_tax As Date
    Public Shared last_sync_tim As Date
    Public Shared last_sync_inv As Date
    Public Shared last_sync_sal As Date
    Public Shared last_sync_pay As Date
    Public Shared last_sync_crd As Date
    Public Shared QBCS As String
    ''' <summary>
    ''' Const values are inlined into every use at compile time, so changing this needs a rebuild of
    ''' all code that reads it.
    ''' </summary>
    Public Const ThreadDelay As Integer = 10

    Public Shared blnEnableSync As Boolean

    Public Shared chk_account_name As String
    Public Shared chk_account_id As String

    ''' <summary>
    ''' Both flags are explicitly False. OkToStart below gets the same False by default, so all
    ''' three start in the not-ready state.
    ''' </summary>
    Public Shared blnAccountCheckValid As Boolean = False
    Public Shared flag_account_check As Boolean = False
    Public Shared OkToStart As Boolean

    ''' <summary>
    ''' This is a Shared field with an initializer rather than a Const, so it can be replaced at run
    ''' time. The initializer runs once, before Form1's shared members are first used.
    ''' </summary>
    Public Shared web_server As String = "https://api.ledgersync.example"

    Public Shared super_user_id As String
    Public Shared super_user_name As String

    Public Shared QBXMLV As String
    Public Shared InstallerFile As String

    Public Shared auth_message As String
    Public Shared data_months As Integer

    ''' <summary>
    ''' Dim at class level makes a Private instance field, so each Form1 has its own copy, unlike
    ''' the Shared members above.
    ''' </summary>
    Dim blnSupressAutoSyncNowDialog As Boolean

    ''' <summary>
    ''' Holds Nothing until assigned, and invoking it while Nothing raises a NullReferenceException.
    ''' </summary>
    Private ChangePictureVisibility As PictureVisibilityDelegate

    Dim blnSingleItemSync As Boolean

    ''' <summary>
    ''' Windows Forms controls may only be touched from the thread that created them. Code running
    ''' on this thread must marshal control updates back through Invoke or BeginInvoke.
    ''' </summary>
    Private sync_thread As System.Threading.Thread
    Const MAXLEN As Integer = 9000000
    Dim appDataPath As String

    ''' <summary>
    ''' Like the shared timestamps, this starts at Date.MinValue, which is already in the past if
    ''' compared with Now before it is assigned.
    ''' </summary>
    Dim NextSyncTime As Date
    Dim blnReEnableAutoSync As Boolean
    ''' <summary>
    ''' Assigning a new control to a WithEvents field detaches its Handles-clause handlers from the
    ''' old object and attaches them to the new one.
    ''' </summary>
    Friend WithEvents lblNextTime As System.Windows.Forms.Label
    Friend WithEvents lblNextSyncAt As System.Windows.Forms.Label
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread. Its handlers may therefore update
    ''' controls directly, but the window stops responding while a handler runs. The same holds for
    ''' pbTimer, timerClearBars and pingTimer.
    ''' </summary>
    Friend WithEvents timerAutoSync As System.Windows.Forms.Timer
    Friend WithEvents btnOpenLogPath As System.Windows.Forms.Button
    Public SyncLogWriter As LogWriter


    Friend WithEvents lblCTPUPD As System.Windows.Forms.Label

    Dim FeatureSet0001 As Integer

    Dim FeatureSet0002 As Integer
    Dim FeatureSet0003 As Integer

    Friend WithEvents lblACTUPD As System.Windows.Forms.Label
    Friend WithEvents lblCUSUPD As System.Windows.Forms.Label
    Friend WithEvents lblVENUPD As System.Windows.Forms.Label
    Friend WithEvents lblEMPUPD As System.Windows.Forms.Label
    Friend WithEvents lblPMDUPD As System.Windows.Forms.Label
    Friend WithEvents lblCLSUPD As System.Windows.Forms.Label
    Friend WithEvents lblITMUPD As System.Windows.Forms.Label
    Friend WithEvents lblPMTUPD As System.Windows.Forms.Label
    Friend WithEvents lblINVUPD As System.Windows.Forms.Label
    Friend WithEvents lblTIMUPD As System.Windows.Forms.Label
    Friend WithEvents lblTAXUPD As System.Windows.Forms.Label
    Friend WithEvents lblTRMUPD As System.Windows.Forms.Label
    Friend WithEvents pbTimer As System.Windows.Forms.Timer
    Friend WithEvents btnLog As System.Windows.Forms.Button
    Dim CurrPBar As ProgressBar
    Friend WithEvents lblCHKUPD As System.Windows.Forms.Label
    Dim LogView As Boolean
    Friend WithEvents lblCRDUPD As System.Windows.Forms.Label
    Friend WithEvents ComboXHours As System.Windows.Forms.ComboBox
    Friend WithEvents lblSyncEvery As System.Windows.Forms.Label

    Dim blnServiceMessage As Boolean

    Dim setting_version As String
    Dim setting_version_date As Date
    Dim setting_active As Boolean
    Dim setting_notes As String

    Dim server_message As String

    Dim min_version As String
    Dim stable_version As String
    ''' <summary>
    ''' Each array is Nothing until it is dimensioned, so indexing one first raises a
    ''' NullReferenceException. ReDim Preserve can only resize the last dimension of these
    ''' two-dimensional arrays.
    ''' </summary>
    Dim arrCusUPD(,) As String
    Dim arrActUPD(,) As String
    Dim arrEmpUPD(,) As String
    Dim arrVenUPD(,) As String
    Dim arrItmUPD(,) As String
    Dim arrClsUPD(,) As String
    Dim arrPmdUPD(,) As String
    Dim arrTrmUPD(,) As String
    Dim arrTaxUPD(,) As String
    Dim arrTimUPD(,) As String
    Dim arrInvUPD(,) As String
    Dim arrPayUPD(,) As String
    Dim arrCrdUPD(,) As String
    Dim arrPrjUPD(,) As String
    Dim arrChkUPD(,) As String
    Dim sync_freq As Integer

    Dim account_id As String
    Dim blnCloseNow As Boolean
    Dim blnFastClose As Boolean

    Dim blnWarnFullyear As Boolean
    Dim blnAbort1 As Boolean

    Dim last_full_build As Date
    Dim blnSyncTips As Boolean

    Dim sync_onstart As Boolean
    Dim enable_logging As Boolean
    Dim logtoscreen As Boolean
    Dim blnTestLogin As Boolean

    Dim blnDoSyncUpdate As Boolean

    Friend WithEvents NIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents mnu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuShow As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuStart As System.Windows.Forms.MenuItem
    Friend WithEvents mnuStop As System.Windows.Forms.MenuItem
    Friend WithEvents tab1 As System.Windows.Forms.TabControl
    Friend WithEvents pgMain As System.Windows.Forms.TabPage
    Friend WithEvents pgSynch As System.Windows.Forms.TabPage

    Friend WithEvents pass As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label


    Friend WithEvents txtAccountID As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label

    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents btnHide As System.Windows.Forms.Button
    Friend WithEvents btnQuit As System.Windows.Forms.Button
    Friend WithEvents chkEnableSync As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' This is Nothing until a dictionary is constructed. Reading a missing key through the indexer
    ''' raises a KeyNotFoundException, whereas TryGetValue returns False.
    ''' </summary>
    Public aClientSettings As Dictionary(Of String, String)


    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents pboxACT As PictureBox

    Private components As System.ComponentModel.IContainer
    Friend WithEvents txtResult As TextBox
    Friend WithEvents Button7 As Button
    Friend WithEvents lblBarSalesReceipts As Label
    Friend WithEvents txtTest As TextBox
    Friend WithEvents txtTest2 As TextBox
    Friend WithEvents pbACT As ProgressBar
    Friend WithEvents pbCTP As ProgressBar
    Friend WithEvents pboxCTP As PictureBox
    Friend WithEvents pboxCUS As PictureBox
    Friend WithEvents pbCUS As ProgressBar
    Friend WithEvents pboxEMP As PictureBox
    Friend WithEvents pbEMP As ProgressBar
    Friend WithEvents pboxVEN As PictureBox
    Friend WithEvents pbVEN As ProgressBar
    Friend WithEvents pboxITM As PictureBox
    Friend WithEvents pbITM As ProgressBar
    Friend WithEvents pboxCLS As PictureBox
    Friend WithEvents pbCLS As ProgressBar
    Friend WithEvents pboxPMD As PictureBox
    Friend WithEvents pbPMD As ProgressBar
    Friend WithEvents pboxTRM As PictureBox
    Friend WithEvents pbTRM As ProgressBar
    Friend WithEvents pboxTAX As PictureBox
    Friend WithEvents pbTAX As ProgressBar
    Friend WithEvents pboxTIM As PictureBox
    Friend WithEvents pbTIM As ProgressBar
    Friend WithEvents pboxINV As PictureBox
    Friend WithEvents pbINV As ProgressBar
    Friend WithEvents pboxSAL As PictureBox
    Friend WithEvents pbSAL As ProgressBar
    Friend WithEvents pboxPMT As PictureBox
    Friend WithEvents pbPMT As ProgressBar
    Friend WithEvents pboxCRD As PictureBox
    Friend WithEvents pbCRD As ProgressBar
    Friend WithEvents pboxCHK As PictureBox
    Friend WithEvents pbCHK As ProgressBar
    Friend WithEvents timerClearBars As System.Windows.Forms.Timer
    ''' <summary>
    ''' These are public instance flags, False until set, and other code can read or change them on
    ''' the form object.
    ''' </summary>
    Public QBConnected As Boolean
    Public Authenticated As Boolean
    Friend WithEvents app_logo As PictureBox
    Public msgNewVersion As String


    Friend WithEvents ttip1 As ToolTip
    Friend WithEvents authCheckBusy As PictureBox
    ''' <summary>
    ''' When RunWorkerAsync is called from the UI thread, a BackgroundWorker raises ProgressChanged
    ''' and RunWorkerCompleted on that thread. Only DoWork runs on the pool thread, so only DoWork
    ''' must avoid touching controls.
    ''' </summary>
    Friend WithEvents bw1 As BackgroundWorker
    Friend WithEvents status_panel As Panel
    Friend WithEvents lblConnection As Label
    Friend WithEvents pingTimer As System.Windows.Forms.Timer
    Friend WithEvents pingResult As TextBox
    Friend WithEvents txtServiceMessage As TextBox
    Friend WithEvents lblConnectionStatus As Label
    Friend WithEvents txtServer As TextBox
    Friend WithEvents lblServer As Label
    Friend WithEvents sync_key As TextBox
    Friend WithEvents lblSyncKey As Label

End Class
End Namespace
