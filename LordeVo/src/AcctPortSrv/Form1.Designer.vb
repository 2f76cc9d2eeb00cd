Namespace AcctPortSrv
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.NIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.mnu1 = New System.Windows.Forms.ContextMenu()
        Me.mnuStart = New System.Windows.Forms.MenuItem()
        Me.mnuStop = New System.Windows.Forms.MenuItem()
        Me.mnuShow = New System.Windows.Forms.MenuItem()
        Me.mnuExit = New System.Windows.Forms.MenuItem()
        Me.tab1 = New System.Windows.Forms.TabControl()
        Me.pgMain = New System.Windows.Forms.TabPage()
        Me.sync_key = New System.Windows.Forms.TextBox()
        Me.lblSyncKey = New System.Windows.Forms.Label()
        Me.txtServer = New System.Windows.Forms.TextBox()
        Me.lblServer = New System.Windows.Forms.Label()
        Me.authCheckBusy = New System.Windows.Forms.PictureBox()
        Me.app_logo = New System.Windows.Forms.PictureBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.pgSynch = New System.Windows.Forms.TabPage()
        Me.sync_combo = New System.Windows.Forms.ComboBox()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.lblNextTime = New System.Windows.Forms.Label()
        Me.lblNextSyncAt = New System.Windows.Forms.Label()
        Me.lblSyncEvery = New System.Windows.Forms.Label()
        Me.ComboXHours = New System.Windows.Forms.ComboBox()
        Me.chk_logging = New System.Windows.Forms.CheckBox()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.combo_sync_reset = New System.Windows.Forms.ComboBox()
        Me.btnSyncReset = New System.Windows.Forms.Button()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.lblStatus2 = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtSyncEvery = New System.Windows.Forms.TextBox()
        Me.chkEnableSync = New System.Windows.Forms.CheckBox()
        Me.btnSync = New System.Windows.Forms.Button()
        Me.chk_logtoscreen = New System.Windows.Forms.CheckBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.lblSuperUser = New System.Windows.Forms.Label()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.txtAccountID = New System.Windows.Forms.TextBox()
        Me.pass = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chk_sync_onstart = New System.Windows.Forms.CheckBox()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.btnHide = New System.Windows.Forms.Button()
        Me.btnQuit = New System.Windows.Forms.Button()
        Me.ThreadTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.lblACTUPD = New System.Windows.Forms.Label()
        Me.lblCUSUPD = New System.Windows.Forms.Label()
        Me.lblVENUPD = New System.Windows.Forms.Label()
        Me.lblEMPUPD = New System.Windows.Forms.Label()
        Me.lblPMDUPD = New System.Windows.Forms.Label()
        Me.lblCLSUPD = New System.Windows.Forms.Label()
        Me.lblITMUPD = New System.Windows.Forms.Label()
        Me.lblPMTUPD = New System.Windows.Forms.Label()
        Me.lblINVUPD = New System.Windows.Forms.Label()
        Me.lblTIMUPD = New System.Windows.Forms.Label()
        Me.lblTAXUPD = New System.Windows.Forms.Label()
        Me.lblTRMUPD = New System.Windows.Forms.Label()
        Me.pbTimer = New System.Windows.Forms.Timer(Me.components)
        Me.btnLog = New System.Windows.Forms.Button()
        Me.lblCHKUPD = New System.Windows.Forms.Label()
        Me.lblCRDUPD = New System.Windows.Forms.Label()
        Me.timerAutoSync = New System.Windows.Forms.Timer(Me.components)
        Me.btnOpenLogPath = New System.Windows.Forms.Button()
        Me.lblCTPUPD = New System.Windows.Forms.Label()
        Me.txtResult = New System.Windows.Forms.TextBox()
        Me.lblBarSalesReceipts = New System.Windows.Forms.Label()
        Me.txtTest = New System.Windows.Forms.TextBox()
        Me.txtTest2 = New System.Windows.Forms.TextBox()
        Me.pbACT = New System.Windows.Forms.ProgressBar()
        Me.pbCTP = New System.Windows.Forms.ProgressBar()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.pbCUS = New System.Windows.Forms.ProgressBar()
        Me.pbEMP = New System.Windows.Forms.ProgressBar()
        Me.pbVEN = New System.Windows.Forms.ProgressBar()
        Me.pbITM = New System.Windows.Forms.ProgressBar()
        Me.pbCLS = New System.Windows.Forms.ProgressBar()
        Me.pbPMD = New System.Windows.Forms.ProgressBar()
        Me.pbTRM = New System.Windows.Forms.ProgressBar()
        Me.pbTAX = New System.Windows.Forms.ProgressBar()
        Me.pbTIM = New System.Windows.Forms.ProgressBar()
        Me.pbINV = New System.Windows.Forms.ProgressBar()
        Me.pbSAL = New System.Windows.Forms.ProgressBar()
        Me.pbPMT = New System.Windows.Forms.ProgressBar()
        Me.pbCRD = New System.Windows.Forms.ProgressBar()
        Me.pbCHK = New System.Windows.Forms.ProgressBar()
        Me.timerClearBars = New System.Windows.Forms.Timer(Me.components)
        Me.ttip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pboxCHK = New System.Windows.Forms.PictureBox()
        Me.pboxCRD = New System.Windows.Forms.PictureBox()
        Me.pboxPMT = New System.Windows.Forms.PictureBox()
        Me.pboxSAL = New System.Windows.Forms.PictureBox()
        Me.pboxINV = New System.Windows.Forms.PictureBox()
        Me.pboxTIM = New System.Windows.Forms.PictureBox()
        Me.pboxTAX = New System.Windows.Forms.PictureBox()
        Me.pboxTRM = New System.Windows.Forms.PictureBox()
        Me.pboxPMD = New System.Windows.Forms.PictureBox()
        Me.pboxCLS = New System.Windows.Forms.PictureBox()
        Me.pboxITM = New System.Windows.Forms.PictureBox()
        Me.pboxVEN = New System.Windows.Forms.PictureBox()
        Me.pboxEMP = New System.Windows.Forms.PictureBox()
        Me.pboxCUS = New System.Windows.Forms.PictureBox()
        Me.pboxCTP = New System.Windows.Forms.PictureBox()
        Me.pboxACT = New System.Windows.Forms.PictureBox()
        Me.bw1 = New System.ComponentModel.BackgroundWorker()
        Me.status_panel = New System.Windows.Forms.Panel()
        Me.lblConnectionStatus = New System.Windows.Forms.Label()
        Me.txtServiceMessage = New System.Windows.Forms.TextBox()
        Me.lblConnection = New System.Windows.Forms.Label()
        Me.pingTimer = New System.Windows.Forms.Timer(Me.components)
        Me.pingResult = New System.Windows.Forms.TextBox()
        Me.tab1.SuspendLayout()
        Me.pgMain.SuspendLayout()
        CType(Me.authCheckBusy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.app_logo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pgSynch.SuspendLayout()
        CType(Me.pboxCHK, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxCRD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxPMT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxSAL, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxINV, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxTIM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxTAX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxTRM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxPMD, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxCLS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxITM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxVEN, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxEMP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxCUS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxCTP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pboxACT, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.status_panel.SuspendLayout()
        Me.SuspendLayout()
        '
        'NIcon
        '
        Me.NIcon.ContextMenu = Me.mnu1
        Me.NIcon.Icon = CType(resources.GetObject("NIcon.Icon"), System.Drawing.Icon)
        Me.NIcon.Text = "QuadeTo Sync"
        '
        'mnu1
        '
        Me.mnu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuStart, Me.mnuStop, Me.mnuShow, Me.mnuExit})
        '
        'mnuStart
        '
        Me.mnuStart.Index = 0
        Me.mnuStart.Text = "Start Server"
        Me.mnuStart.Visible = False
        '
        'mnuStop
        '
        Me.mnuStop.Index = 1
        Me.mnuStop.Text = "Stop Server"
        Me.mnuStop.Visible = False
        '
        'mnuShow
        '
        Me.mnuShow.Index = 2
        Me.mnuShow.Text = "Show"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 3
        Me.mnuExit.Text = "Exit"
        '
        'tab1
        '
        Me.tab1.Controls.Add(Me.pgMain)
        Me.tab1.Controls.Add(Me.pgSynch)
        Me.tab1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tab1.ItemSize = New System.Drawing.Size(82, 30)
        Me.tab1.Location = New System.Drawing.Point(0, 3)
        Me.tab1.Name = "tab1"
        Me.tab1.Padding = New System.Drawing.Point(20, 3)
        Me.tab1.SelectedIndex = 0
        Me.tab1.Size = New System.Drawing.Size(816, 198)
        Me.tab1.TabIndex = 20
        '
        'pgMain
        '
        Me.pgMain.Controls.Add(Me.sync_key)
        Me.pgMain.Controls.Add(Me.lblSyncKey)
        Me.pgMain.Controls.Add(Me.txtServer)
        Me.pgMain.Controls.Add(Me.lblServer)
        Me.pgMain.Controls.Add(Me.authCheckBusy)
        Me.pgMain.Controls.Add(Me.app_logo)
        Me.pgMain.Controls.Add(Me.Button4)
        Me.pgMain.Controls.Add(Me.Label15)
        Me.pgMain.Location = New System.Drawing.Point(4, 34)
        Me.pgMain.Name = "pgMain"
        Me.pgMain.Size = New System.Drawing.Size(808, 160)
        Me.pgMain.TabIndex = 0
        Me.pgMain.Text = "Settings"
        '
        'sync_key
        '
        Me.sync_key.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sync_key.Location = New System.Drawing.Point(72, 52)
        Me.sync_key.Name = "sync_key"
        Me.sync_key.Size = New System.Drawing.Size(316, 26)
        Me.sync_key.TabIndex = 49
        '
        'lblSyncKey
        '
        Me.lblSyncKey.BackColor = System.Drawing.Color.Transparent
        Me.lblSyncKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSyncKey.Location = New System.Drawing.Point(-1, 57)
        Me.lblSyncKey.Name = "lblSyncKey"
        Me.lblSyncKey.Size = New System.Drawing.Size(71, 18)
        Me.lblSyncKey.TabIndex = 48
        Me.lblSyncKey.Text = "Sync Key"
        Me.lblSyncKey.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtServer
        '
        Me.txtServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServer.Location = New System.Drawing.Point(72, 90)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(317, 26)
        Me.txtServer.TabIndex = 47
        Me.txtServer.Visible = False
        '
        'lblServer
        '
        Me.lblServer.BackColor = System.Drawing.Color.Transparent
        Me.lblServer.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServer.Location = New System.Drawing.Point(-4, 93)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(72, 21)
        Me.lblServer.TabIndex = 46
        Me.lblServer.Text = "Server"
        Me.lblServer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblServer.Visible = False
        '
        'authCheckBusy
        '
        Me.authCheckBusy.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.authCheckBusy.Image = My.Resources.Resources.busy_32
        Me.authCheckBusy.Location = New System.Drawing.Point(469, 22)
        Me.authCheckBusy.Name = "authCheckBusy"
        Me.authCheckBusy.Size = New System.Drawing.Size(40, 34)
        Me.authCheckBusy.TabIndex = 45
        Me.authCheckBusy.TabStop = False
        Me.authCheckBusy.Visible = False
        '
        'app_logo
        '
        Me.app_logo.BackColor = System.Drawing.Color.Transparent
        Me.app_logo.BackgroundImage = My.Resources.Resources.AppLogo
        Me.app_logo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.app_logo.Location = New System.Drawing.Point(532, 3)
        Me.app_logo.Name = "app_logo"
        Me.app_logo.Size = New System.Drawing.Size(273, 113)
        Me.app_logo.TabIndex = 44
        Me.app_logo.TabStop = False
        Me.app_logo.Visible = False
        '
        'Button4
        '
        Me.Button4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.Location = New System.Drawing.Point(394, 15)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(69, 60)
        Me.Button4.TabIndex = 43
        Me.Button4.Text = "Test Login"
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(8, 8)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(96, 24)
        Me.Label15.TabIndex = 42
        Me.Label15.Text = "Settings"
        '
        'pgSynch
        '
        Me.pgSynch.Controls.Add(Me.sync_combo)
        Me.pgSynch.Controls.Add(Me.Button7)
        Me.pgSynch.Controls.Add(Me.lblNextTime)
        Me.pgSynch.Controls.Add(Me.lblNextSyncAt)
        Me.pgSynch.Controls.Add(Me.lblSyncEvery)
        Me.pgSynch.Controls.Add(Me.ComboXHours)
        Me.pgSynch.Controls.Add(Me.chk_logging)
        Me.pgSynch.Controls.Add(Me.Button6)
        Me.pgSynch.Controls.Add(Me.Label21)
        Me.pgSynch.Controls.Add(Me.combo_sync_reset)
        Me.pgSynch.Controls.Add(Me.btnSyncReset)
        Me.pgSynch.Controls.Add(Me.Label19)
        Me.pgSynch.Controls.Add(Me.lblStatus2)
        Me.pgSynch.Controls.Add(Me.lblStatus)
        Me.pgSynch.Controls.Add(Me.Label12)
        Me.pgSynch.Controls.Add(Me.Label11)
        Me.pgSynch.Controls.Add(Me.Label10)
        Me.pgSynch.Controls.Add(Me.txtSyncEvery)
        Me.pgSynch.Controls.Add(Me.chkEnableSync)
        Me.pgSynch.Controls.Add(Me.btnSync)
        Me.pgSynch.Controls.Add(Me.chk_logtoscreen)
        Me.pgSynch.Location = New System.Drawing.Point(4, 34)
        Me.pgSynch.Name = "pgSynch"
        Me.pgSynch.Size = New System.Drawing.Size(808, 160)
        Me.pgSynch.TabIndex = 2
        Me.pgSynch.Text = "Synchronize"
        '
        'sync_combo
        '
        Me.sync_combo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.sync_combo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.sync_combo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sync_combo.Location = New System.Drawing.Point(49, 121)
        Me.sync_combo.Name = "sync_combo"
        Me.sync_combo.Size = New System.Drawing.Size(152, 24)
        Me.sync_combo.TabIndex = 8
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(227, 55)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(63, 34)
        Me.Button7.TabIndex = 57
        Me.Button7.Text = "Test"
        Me.Button7.UseVisualStyleBackColor = True
        Me.Button7.Visible = False
        '
        'lblNextTime
        '
        Me.lblNextTime.BackColor = System.Drawing.SystemColors.Control
        Me.lblNextTime.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNextTime.Location = New System.Drawing.Point(147, 94)
        Me.lblNextTime.Name = "lblNextTime"
        Me.lblNextTime.Size = New System.Drawing.Size(189, 24)
        Me.lblNextTime.TabIndex = 56
        Me.lblNextTime.Text = "00:00:00 AM"
        Me.lblNextTime.Visible = False
        '
        'lblNextSyncAt
        '
        Me.lblNextSyncAt.BackColor = System.Drawing.SystemColors.Control
        Me.lblNextSyncAt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNextSyncAt.Location = New System.Drawing.Point(8, 93)
        Me.lblNextSyncAt.Name = "lblNextSyncAt"
        Me.lblNextSyncAt.Size = New System.Drawing.Size(131, 24)
        Me.lblNextSyncAt.TabIndex = 55
        Me.lblNextSyncAt.Text = "Next auto-sync at: "
        Me.lblNextSyncAt.Visible = False
        '
        'lblSyncEvery
        '
        Me.lblSyncEvery.BackColor = System.Drawing.SystemColors.Control
        Me.lblSyncEvery.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSyncEvery.Location = New System.Drawing.Point(8, 68)
        Me.lblSyncEvery.Name = "lblSyncEvery"
        Me.lblSyncEvery.Size = New System.Drawing.Size(78, 24)
        Me.lblSyncEvery.TabIndex = 54
        Me.lblSyncEvery.Text = "Sync Every"
        '
        'ComboXHours
        '
        Me.ComboXHours.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ComboXHours.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboXHours.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboXHours.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23"})
        Me.ComboXHours.Location = New System.Drawing.Point(87, 64)
        Me.ComboXHours.Name = "ComboXHours"
        Me.ComboXHours.Size = New System.Drawing.Size(46, 23)
        Me.ComboXHours.TabIndex = 53
        '
        'chk_logging
        '
        Me.chk_logging.BackColor = System.Drawing.SystemColors.Control
        Me.chk_logging.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_logging.Location = New System.Drawing.Point(257, 160)
        Me.chk_logging.Name = "chk_logging"
        Me.chk_logging.Size = New System.Drawing.Size(92, 24)
        Me.chk_logging.TabIndex = 49
        Me.chk_logging.Text = "Log To File"
        Me.chk_logging.UseVisualStyleBackColor = False
        Me.chk_logging.Visible = False
        '
        'Button6
        '
        Me.Button6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button6.Location = New System.Drawing.Point(441, 118)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(142, 27)
        Me.Button6.TabIndex = 46
        Me.Button6.Text = "Reinitialize All Data"
        '
        'Label21
        '
        Me.Label21.BackColor = System.Drawing.SystemColors.Control
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(594, 99)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(208, 17)
        Me.Label21.TabIndex = 45
        Me.Label21.Text = "Reset Last Sync Date/Time"
        '
        'combo_sync_reset
        '
        Me.combo_sync_reset.Cursor = System.Windows.Forms.Cursors.Hand
        Me.combo_sync_reset.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.combo_sync_reset.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.combo_sync_reset.Location = New System.Drawing.Point(593, 121)
        Me.combo_sync_reset.Name = "combo_sync_reset"
        Me.combo_sync_reset.Size = New System.Drawing.Size(152, 24)
        Me.combo_sync_reset.TabIndex = 44
        '
        'btnSyncReset
        '
        Me.btnSyncReset.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSyncReset.Location = New System.Drawing.Point(754, 119)
        Me.btnSyncReset.Name = "btnSyncReset"
        Me.btnSyncReset.Size = New System.Drawing.Size(36, 27)
        Me.btnSyncReset.TabIndex = 43
        Me.btnSyncReset.Text = "Set"
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(8, 8)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(129, 30)
        Me.Label19.TabIndex = 42
        Me.Label19.Text = "Synchronize"
        '
        'lblStatus2
        '
        Me.lblStatus2.BackColor = System.Drawing.Color.White
        Me.lblStatus2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblStatus2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus2.Location = New System.Drawing.Point(297, 49)
        Me.lblStatus2.Name = "lblStatus2"
        Me.lblStatus2.Size = New System.Drawing.Size(492, 40)
        Me.lblStatus2.TabIndex = 13
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.Color.White
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(397, 20)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(391, 24)
        Me.lblStatus.TabIndex = 12
        Me.lblStatus.Text = "Stopped"
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.SystemColors.Control
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(351, 23)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(54, 24)
        Me.Label12.TabIndex = 11
        Me.Label12.Text = "Status"
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.SystemColors.Control
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(9, 126)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(41, 24)
        Me.Label11.TabIndex = 9
        Me.Label11.Text = "Sync"
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.SystemColors.Control
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(140, 68)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(68, 24)
        Me.Label10.TabIndex = 7
        Me.Label10.Text = "hours"
        '
        'txtSyncEvery
        '
        Me.txtSyncEvery.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSyncEvery.Location = New System.Drawing.Point(173, 14)
        Me.txtSyncEvery.Name = "txtSyncEvery"
        Me.txtSyncEvery.Size = New System.Drawing.Size(56, 21)
        Me.txtSyncEvery.TabIndex = 6
        Me.txtSyncEvery.Visible = False
        '
        'chkEnableSync
        '
        Me.chkEnableSync.BackColor = System.Drawing.SystemColors.Control
        Me.chkEnableSync.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEnableSync.Location = New System.Drawing.Point(8, 41)
        Me.chkEnableSync.Name = "chkEnableSync"
        Me.chkEnableSync.Size = New System.Drawing.Size(213, 24)
        Me.chkEnableSync.TabIndex = 4
        Me.chkEnableSync.Text = "Enable Auto Synchronization"
        Me.chkEnableSync.UseVisualStyleBackColor = False
        '
        'btnSync
        '
        Me.btnSync.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSync.Location = New System.Drawing.Point(208, 119)
        Me.btnSync.Name = "btnSync"
        Me.btnSync.Size = New System.Drawing.Size(75, 27)
        Me.btnSync.TabIndex = 3
        Me.btnSync.Text = "Start"
        '
        'chk_logtoscreen
        '
        Me.chk_logtoscreen.BackColor = System.Drawing.SystemColors.Control
        Me.chk_logtoscreen.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_logtoscreen.Location = New System.Drawing.Point(314, 122)
        Me.chk_logtoscreen.Name = "chk_logtoscreen"
        Me.chk_logtoscreen.Size = New System.Drawing.Size(106, 24)
        Me.chk_logtoscreen.TabIndex = 50
        Me.chk_logtoscreen.Text = "Log To Screen"
        Me.chk_logtoscreen.UseVisualStyleBackColor = False
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(7, 614)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(117, 24)
        Me.Label14.TabIndex = 36
        Me.Label14.Text = "Super User:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSuperUser
        '
        Me.lblSuperUser.BackColor = System.Drawing.Color.White
        Me.lblSuperUser.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSuperUser.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSuperUser.Location = New System.Drawing.Point(132, 614)
        Me.lblSuperUser.Name = "lblSuperUser"
        Me.lblSuperUser.Size = New System.Drawing.Size(180, 24)
        Me.lblSuperUser.TabIndex = 35
        Me.lblSuperUser.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Button5
        '
        Me.Button5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.Location = New System.Drawing.Point(329, 614)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(64, 24)
        Me.Button5.TabIndex = 34
        Me.Button5.Text = "Change"
        '
        'txtAccountID
        '
        Me.txtAccountID.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAccountID.Location = New System.Drawing.Point(877, 625)
        Me.txtAccountID.Name = "txtAccountID"
        Me.txtAccountID.Size = New System.Drawing.Size(149, 26)
        Me.txtAccountID.TabIndex = 0
        '
        'pass
        '
        Me.pass.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pass.Location = New System.Drawing.Point(877, 657)
        Me.pass.Name = "pass"
        Me.pass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.pass.Size = New System.Drawing.Size(149, 26)
        Me.pass.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(797, 631)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(72, 16)
        Me.Label5.TabIndex = 31
        Me.Label5.Text = "Account ID"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(797, 657)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 16)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "Password"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chk_sync_onstart
        '
        Me.chk_sync_onstart.BackColor = System.Drawing.SystemColors.Control
        Me.chk_sync_onstart.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_sync_onstart.Location = New System.Drawing.Point(877, 583)
        Me.chk_sync_onstart.Name = "chk_sync_onstart"
        Me.chk_sync_onstart.Size = New System.Drawing.Size(115, 24)
        Me.chk_sync_onstart.TabIndex = 48
        Me.chk_sync_onstart.Text = "Sync on Start-up"
        Me.chk_sync_onstart.UseVisualStyleBackColor = False
        Me.chk_sync_onstart.Visible = False
        '
        'ListBox1
        '
        Me.ListBox1.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox1.ItemHeight = 14
        Me.ListBox1.Location = New System.Drawing.Point(839, 12)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(730, 270)
        Me.ListBox1.TabIndex = 37
        '
        'btnHide
        '
        Me.btnHide.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHide.Location = New System.Drawing.Point(742, 286)
        Me.btnHide.Name = "btnHide"
        Me.btnHide.Size = New System.Drawing.Size(74, 47)
        Me.btnHide.TabIndex = 39
        Me.btnHide.Text = "Hide"
        '
        'btnQuit
        '
        Me.btnQuit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnQuit.Location = New System.Drawing.Point(742, 220)
        Me.btnQuit.Name = "btnQuit"
        Me.btnQuit.Size = New System.Drawing.Size(74, 47)
        Me.btnQuit.TabIndex = 40
        Me.btnQuit.Text = "Quit"
        Me.ttip1.SetToolTip(Me.btnQuit, "Click here to quit the application.")
        '
        'ThreadTimer
        '
        Me.ThreadTimer.Interval = 300
        '
        'Timer2
        '
        Me.Timer2.Interval = 1
        '
        'lblACTUPD
        '
        Me.lblACTUPD.BackColor = System.Drawing.SystemColors.Control
        Me.lblACTUPD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblACTUPD.Location = New System.Drawing.Point(9, 213)
        Me.lblACTUPD.Name = "lblACTUPD"
        Me.lblACTUPD.Size = New System.Drawing.Size(100, 19)
        Me.lblACTUPD.TabIndex = 42
        Me.lblACTUPD.Text = "Accounts"
        '
        'lblCUSUPD
        '
        Me.lblCUSUPD.BackColor = System.Drawing.SystemColors.Control
        Me.lblCUSUPD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCUSUPD.Location = New System.Drawing.Point(9, 283)
        Me.lblCUSUPD.Name = "lblCUSUPD"
        Me.lblCUSUPD.Size = New System.Drawing.Size(100, 19)
        Me.lblCUSUPD.TabIndex = 45
        Me.lblCUSUPD.Text = "Customers"
        '
        'lblVENUPD
        '
        Me.lblVENUPD.BackColor = System.Drawing.SystemColors.Control
        Me.lblVENUPD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVENUPD.Location = New System.Drawing.Point(9, 348)
        Me.lblVENUPD.Name = "lblVENUPD"
        Me.lblVENUPD.Size = New System.Drawing.Size(100, 19)
        Me.lblVENUPD.TabIndex = 51
        Me.lblVENUPD.Text = "Vendors"
        '
        'lblEMPUPD
        '
        Me.lblEMPUPD.BackColor = System.Drawing.SystemColors.Control
        Me.lblEMPUPD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEMPUPD.Location = New System.Drawing.Point(9, 315)
        Me.lblEMPUPD.Name = "lblEMPUPD"
        Me.lblEMPUPD.Size = New System.Drawing.Size(100, 19)
        Me.lblEMPUPD.TabIndex = 48
        Me.lblEMPUPD.Text = "Employees"
        '
        'lblPMDUPD
        '
        Me.lblPMDUPD.BackColor = System.Drawing.SystemColors.Control
        Me.lblPMDUPD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPMDUPD.Location = New System.Drawing.Point(11, 444)
        Me.lblPMDUPD.Name = "lblPMDUPD"
        Me.lblPMDUPD.Size = New System.Drawing.Size(94, 19)
        Me.lblPMDUPD.TabIndex = 60
        Me.lblPMDUPD.Text = "Pay Methods"
        '
        'lblCLSUPD
        '
        Me.lblCLSUPD.BackColor = System.Drawing.SystemColors.Control
        Me.lblCLSUPD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCLSUPD.Location = New System.Drawing.Point(11, 413)
        Me.lblCLSUPD.Name = "lblCLSUPD"
        Me.lblCLSUPD.Size = New System.Drawing.Size(100, 19)
        Me.lblCLSUPD.TabIndex = 57
        Me.lblCLSUPD.Text = "Classes"
        '
        'lblITMUPD
        '
        Me.lblITMUPD.BackColor = System.Drawing.SystemColors.Control
        Me.lblITMUPD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblITMUPD.Location = New System.Drawing.Point(10, 379)
        Me.lblITMUPD.Name = "lblITMUPD"
        Me.lblITMUPD.Size = New System.Drawing.Size(100, 19)
        Me.lblITMUPD.TabIndex = 54
        Me.lblITMUPD.Text = "Items"
        '
        'lblPMTUPD
        '
        Me.lblPMTUPD.BackColor = System.Drawing.SystemColors.Control
        Me.lblPMTUPD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPMTUPD.Location = New System.Drawing.Point(373, 347)
        Me.lblPMTUPD.Name = "lblPMTUPD"
        Me.lblPMTUPD.Size = New System.Drawing.Size(86, 22)
        Me.lblPMTUPD.TabIndex = 75
        Me.lblPMTUPD.Text = "Payments"
        '
        'lblINVUPD
        '
        Me.lblINVUPD.BackColor = System.Drawing.SystemColors.Control
        Me.lblINVUPD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblINVUPD.Location = New System.Drawing.Point(373, 283)
        Me.lblINVUPD.Name = "lblINVUPD"
        Me.lblINVUPD.Size = New System.Drawing.Size(86, 19)
        Me.lblINVUPD.TabIndex = 72
        Me.lblINVUPD.Text = "Invoices"
        '
        'lblTIMUPD
        '
        Me.lblTIMUPD.BackColor = System.Drawing.SystemColors.Control
        Me.lblTIMUPD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTIMUPD.Location = New System.Drawing.Point(373, 643)
        Me.lblTIMUPD.Name = "lblTIMUPD"
        Me.lblTIMUPD.Size = New System.Drawing.Size(101, 19)
        Me.lblTIMUPD.TabIndex = 69
        Me.lblTIMUPD.Text = "Time Tracking"
        '
        'lblTAXUPD
        '
        Me.lblTAXUPD.BackColor = System.Drawing.SystemColors.Control
        Me.lblTAXUPD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTAXUPD.Location = New System.Drawing.Point(372, 247)
        Me.lblTAXUPD.Name = "lblTAXUPD"
        Me.lblTAXUPD.Size = New System.Drawing.Size(86, 19)
        Me.lblTAXUPD.TabIndex = 66
        Me.lblTAXUPD.Text = "Tax Codes"
        '
        'lblTRMUPD
        '
        Me.lblTRMUPD.BackColor = System.Drawing.SystemColors.Control
        Me.lblTRMUPD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTRMUPD.Location = New System.Drawing.Point(373, 214)
        Me.lblTRMUPD.Name = "lblTRMUPD"
        Me.lblTRMUPD.Size = New System.Drawing.Size(86, 19)
        Me.lblTRMUPD.TabIndex = 63
        Me.lblTRMUPD.Text = "Pmnt Terms"
        '
        'pbTimer
        '
        Me.pbTimer.Interval = 1000
        '
        'btnLog
        '
        Me.btnLog.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLog.Location = New System.Drawing.Point(742, 351)
        Me.btnLog.Name = "btnLog"
        Me.btnLog.Size = New System.Drawing.Size(74, 47)
        Me.btnLog.TabIndex = 80
        Me.btnLog.Text = "Toggle Log View"
        Me.btnLog.UseVisualStyleBackColor = True
        '
        'lblCHKUPD
        '
        Me.lblCHKUPD.BackColor = System.Drawing.SystemColors.Control
        Me.lblCHKUPD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCHKUPD.Location = New System.Drawing.Point(373, 412)
        Me.lblCHKUPD.Name = "lblCHKUPD"
        Me.lblCHKUPD.Size = New System.Drawing.Size(86, 24)
        Me.lblCHKUPD.TabIndex = 82
        Me.lblCHKUPD.Text = "Checks"
        '
        'lblCRDUPD
        '
        Me.lblCRDUPD.BackColor = System.Drawing.SystemColors.Control
        Me.lblCRDUPD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCRDUPD.Location = New System.Drawing.Point(373, 380)
        Me.lblCRDUPD.Name = "lblCRDUPD"
        Me.lblCRDUPD.Size = New System.Drawing.Size(101, 23)
        Me.lblCRDUPD.TabIndex = 84
        Me.lblCRDUPD.Text = "Credit Memos"
        '
        'timerAutoSync
        '
        Me.timerAutoSync.Interval = 5000
        '
        'btnOpenLogPath
        '
        Me.btnOpenLogPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOpenLogPath.Location = New System.Drawing.Point(742, 416)
        Me.btnOpenLogPath.Name = "btnOpenLogPath"
        Me.btnOpenLogPath.Size = New System.Drawing.Size(74, 47)
        Me.btnOpenLogPath.TabIndex = 87
        Me.btnOpenLogPath.Text = "Vew Log Files"
        Me.btnOpenLogPath.UseVisualStyleBackColor = True
        '
        'lblCTPUPD
        '
        Me.lblCTPUPD.BackColor = System.Drawing.SystemColors.Control
        Me.lblCTPUPD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCTPUPD.Location = New System.Drawing.Point(8, 247)
        Me.lblCTPUPD.Name = "lblCTPUPD"
        Me.lblCTPUPD.Size = New System.Drawing.Size(123, 19)
        Me.lblCTPUPD.TabIndex = 89
        Me.lblCTPUPD.Text = "Customer Types"
        '
        'txtResult
        '
        Me.txtResult.Location = New System.Drawing.Point(4, 671)
        Me.txtResult.Multiline = True
        Me.txtResult.Name = "txtResult"
        Me.txtResult.Size = New System.Drawing.Size(140, 70)
        Me.txtResult.TabIndex = 90
        '
        'lblBarSalesReceipts
        '
        Me.lblBarSalesReceipts.BackColor = System.Drawing.SystemColors.Control
        Me.lblBarSalesReceipts.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBarSalesReceipts.Location = New System.Drawing.Point(373, 316)
        Me.lblBarSalesReceipts.Name = "lblBarSalesReceipts"
        Me.lblBarSalesReceipts.Size = New System.Drawing.Size(101, 19)
        Me.lblBarSalesReceipts.TabIndex = 91
        Me.lblBarSalesReceipts.Text = "Sales Receipts"
        '
        'txtTest
        '
        Me.txtTest.Location = New System.Drawing.Point(164, 671)
        Me.txtTest.Multiline = True
        Me.txtTest.Name = "txtTest"
        Me.txtTest.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtTest.Size = New System.Drawing.Size(280, 155)
        Me.txtTest.TabIndex = 93
        '
        'txtTest2
        '
        Me.txtTest2.Location = New System.Drawing.Point(450, 671)
        Me.txtTest2.Multiline = True
        Me.txtTest2.Name = "txtTest2"
        Me.txtTest2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtTest2.Size = New System.Drawing.Size(364, 155)
        Me.txtTest2.TabIndex = 94
        '
        'pbACT
        '
        Me.pbACT.ForeColor = System.Drawing.Color.ForestGreen
        Me.pbACT.Location = New System.Drawing.Point(145, 209)
        Me.pbACT.Name = "pbACT"
        Me.pbACT.Size = New System.Drawing.Size(212, 23)
        Me.pbACT.TabIndex = 95
        '
        'pbCTP
        '
        Me.pbCTP.ForeColor = System.Drawing.Color.ForestGreen
        Me.pbCTP.Location = New System.Drawing.Point(145, 245)
        Me.pbCTP.Name = "pbCTP"
        Me.pbCTP.Size = New System.Drawing.Size(212, 23)
        Me.pbCTP.TabIndex = 96
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "icon_dl.png")
        Me.ImageList1.Images.SetKeyName(1, "icon_ul.png")
        Me.ImageList1.Images.SetKeyName(2, "icon_qb_sm.png")
        '
        'pbCUS
        '
        Me.pbCUS.ForeColor = System.Drawing.Color.ForestGreen
        Me.pbCUS.Location = New System.Drawing.Point(145, 279)
        Me.pbCUS.Name = "pbCUS"
        Me.pbCUS.Size = New System.Drawing.Size(212, 23)
        Me.pbCUS.TabIndex = 99
        '
        'pbEMP
        '
        Me.pbEMP.ForeColor = System.Drawing.Color.ForestGreen
        Me.pbEMP.Location = New System.Drawing.Point(145, 313)
        Me.pbEMP.Name = "pbEMP"
        Me.pbEMP.Size = New System.Drawing.Size(212, 23)
        Me.pbEMP.TabIndex = 101
        '
        'pbVEN
        '
        Me.pbVEN.ForeColor = System.Drawing.Color.ForestGreen
        Me.pbVEN.Location = New System.Drawing.Point(145, 346)
        Me.pbVEN.Name = "pbVEN"
        Me.pbVEN.Size = New System.Drawing.Size(212, 23)
        Me.pbVEN.TabIndex = 103
        '
        'pbITM
        '
        Me.pbITM.ForeColor = System.Drawing.Color.ForestGreen
        Me.pbITM.Location = New System.Drawing.Point(145, 378)
        Me.pbITM.Name = "pbITM"
        Me.pbITM.Size = New System.Drawing.Size(212, 23)
        Me.pbITM.TabIndex = 105
        '
        'pbCLS
        '
        Me.pbCLS.ForeColor = System.Drawing.Color.ForestGreen
        Me.pbCLS.Location = New System.Drawing.Point(145, 410)
        Me.pbCLS.Name = "pbCLS"
        Me.pbCLS.Size = New System.Drawing.Size(212, 23)
        Me.pbCLS.TabIndex = 107
        '
        'pbPMD
        '
        Me.pbPMD.ForeColor = System.Drawing.Color.ForestGreen
        Me.pbPMD.Location = New System.Drawing.Point(145, 443)
        Me.pbPMD.Name = "pbPMD"
        Me.pbPMD.Size = New System.Drawing.Size(212, 23)
        Me.pbPMD.TabIndex = 109
        '
        'pbTRM
        '
        Me.pbTRM.ForeColor = System.Drawing.Color.ForestGreen
        Me.pbTRM.Location = New System.Drawing.Point(503, 209)
        Me.pbTRM.Name = "pbTRM"
        Me.pbTRM.Size = New System.Drawing.Size(212, 23)
        Me.pbTRM.TabIndex = 111
        '
        'pbTAX
        '
        Me.pbTAX.ForeColor = System.Drawing.Color.ForestGreen
        Me.pbTAX.Location = New System.Drawing.Point(503, 245)
        Me.pbTAX.Name = "pbTAX"
        Me.pbTAX.Size = New System.Drawing.Size(212, 23)
        Me.pbTAX.TabIndex = 113
        '
        'pbTIM
        '
        Me.pbTIM.ForeColor = System.Drawing.Color.ForestGreen
        Me.pbTIM.Location = New System.Drawing.Point(503, 641)
        Me.pbTIM.Name = "pbTIM"
        Me.pbTIM.Size = New System.Drawing.Size(212, 23)
        Me.pbTIM.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.pbTIM.TabIndex = 115
        '
        'pbINV
        '
        Me.pbINV.ForeColor = System.Drawing.Color.ForestGreen
        Me.pbINV.Location = New System.Drawing.Point(503, 281)
        Me.pbINV.Name = "pbINV"
        Me.pbINV.Size = New System.Drawing.Size(212, 23)
        Me.pbINV.TabIndex = 117
        '
        'pbSAL
        '
        Me.pbSAL.ForeColor = System.Drawing.Color.ForestGreen
        Me.pbSAL.Location = New System.Drawing.Point(503, 314)
        Me.pbSAL.Name = "pbSAL"
        Me.pbSAL.Size = New System.Drawing.Size(212, 23)
        Me.pbSAL.TabIndex = 119
        '
        'pbPMT
        '
        Me.pbPMT.ForeColor = System.Drawing.Color.ForestGreen
        Me.pbPMT.Location = New System.Drawing.Point(503, 347)
        Me.pbPMT.Name = "pbPMT"
        Me.pbPMT.Size = New System.Drawing.Size(212, 23)
        Me.pbPMT.TabIndex = 121
        '
        'pbCRD
        '
        Me.pbCRD.ForeColor = System.Drawing.Color.ForestGreen
        Me.pbCRD.Location = New System.Drawing.Point(503, 378)
        Me.pbCRD.Name = "pbCRD"
        Me.pbCRD.Size = New System.Drawing.Size(212, 23)
        Me.pbCRD.TabIndex = 123
        '
        'pbCHK
        '
        Me.pbCHK.ForeColor = System.Drawing.Color.ForestGreen
        Me.pbCHK.Location = New System.Drawing.Point(503, 411)
        Me.pbCHK.Name = "pbCHK"
        Me.pbCHK.Size = New System.Drawing.Size(212, 23)
        Me.pbCHK.TabIndex = 125
        '
        'timerClearBars
        '
        Me.timerClearBars.Interval = 2000
        '
        'ttip1
        '
        Me.ttip1.Active = False
        Me.ttip1.IsBalloon = True
        Me.ttip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ttip1.ToolTipTitle = "QuadeTo Sync Tips"
        '
        'pboxCHK
        '
        Me.pboxCHK.Location = New System.Drawing.Point(479, 413)
        Me.pboxCHK.Name = "pboxCHK"
        Me.pboxCHK.Size = New System.Drawing.Size(20, 20)
        Me.pboxCHK.TabIndex = 126
        Me.pboxCHK.TabStop = False
        '
        'pboxCRD
        '
        Me.pboxCRD.Location = New System.Drawing.Point(479, 380)
        Me.pboxCRD.Name = "pboxCRD"
        Me.pboxCRD.Size = New System.Drawing.Size(20, 20)
        Me.pboxCRD.TabIndex = 124
        Me.pboxCRD.TabStop = False
        '
        'pboxPMT
        '
        Me.pboxPMT.Location = New System.Drawing.Point(479, 349)
        Me.pboxPMT.Name = "pboxPMT"
        Me.pboxPMT.Size = New System.Drawing.Size(20, 20)
        Me.pboxPMT.TabIndex = 122
        Me.pboxPMT.TabStop = False
        '
        'pboxSAL
        '
        Me.pboxSAL.Location = New System.Drawing.Point(479, 316)
        Me.pboxSAL.Name = "pboxSAL"
        Me.pboxSAL.Size = New System.Drawing.Size(20, 20)
        Me.pboxSAL.TabIndex = 120
        Me.pboxSAL.TabStop = False
        '
        'pboxINV
        '
        Me.pboxINV.Location = New System.Drawing.Point(479, 283)
        Me.pboxINV.Name = "pboxINV"
        Me.pboxINV.Size = New System.Drawing.Size(20, 20)
        Me.pboxINV.TabIndex = 118
        Me.pboxINV.TabStop = False
        '
        'pboxTIM
        '
        Me.pboxTIM.Location = New System.Drawing.Point(479, 643)
        Me.pboxTIM.Name = "pboxTIM"
        Me.pboxTIM.Size = New System.Drawing.Size(20, 20)
        Me.pboxTIM.TabIndex = 116
        Me.pboxTIM.TabStop = False
        '
        'pboxTAX
        '
        Me.pboxTAX.Location = New System.Drawing.Point(479, 247)
        Me.pboxTAX.Name = "pboxTAX"
        Me.pboxTAX.Size = New System.Drawing.Size(20, 20)
        Me.pboxTAX.TabIndex = 114
        Me.pboxTAX.TabStop = False
        '
        'pboxTRM
        '
        Me.pboxTRM.Location = New System.Drawing.Point(479, 210)
        Me.pboxTRM.Name = "pboxTRM"
        Me.pboxTRM.Size = New System.Drawing.Size(20, 20)
        Me.pboxTRM.TabIndex = 112
        Me.pboxTRM.TabStop = False
        '
        'pboxPMD
        '
        Me.pboxPMD.Location = New System.Drawing.Point(121, 444)
        Me.pboxPMD.Name = "pboxPMD"
        Me.pboxPMD.Size = New System.Drawing.Size(20, 20)
        Me.pboxPMD.TabIndex = 110
        Me.pboxPMD.TabStop = False
        '
        'pboxCLS
        '
        Me.pboxCLS.Location = New System.Drawing.Point(121, 411)
        Me.pboxCLS.Name = "pboxCLS"
        Me.pboxCLS.Size = New System.Drawing.Size(20, 20)
        Me.pboxCLS.TabIndex = 108
        Me.pboxCLS.TabStop = False
        '
        'pboxITM
        '
        Me.pboxITM.Location = New System.Drawing.Point(121, 379)
        Me.pboxITM.Name = "pboxITM"
        Me.pboxITM.Size = New System.Drawing.Size(20, 20)
        Me.pboxITM.TabIndex = 106
        Me.pboxITM.TabStop = False
        '
        'pboxVEN
        '
        Me.pboxVEN.Location = New System.Drawing.Point(121, 347)
        Me.pboxVEN.Name = "pboxVEN"
        Me.pboxVEN.Size = New System.Drawing.Size(20, 20)
        Me.pboxVEN.TabIndex = 104
        Me.pboxVEN.TabStop = False
        '
        'pboxEMP
        '
        Me.pboxEMP.Location = New System.Drawing.Point(121, 314)
        Me.pboxEMP.Name = "pboxEMP"
        Me.pboxEMP.Size = New System.Drawing.Size(20, 20)
        Me.pboxEMP.TabIndex = 102
        Me.pboxEMP.TabStop = False
        '
        'pboxCUS
        '
        Me.pboxCUS.Location = New System.Drawing.Point(121, 280)
        Me.pboxCUS.Name = "pboxCUS"
        Me.pboxCUS.Size = New System.Drawing.Size(20, 20)
        Me.pboxCUS.TabIndex = 100
        Me.pboxCUS.TabStop = False
        '
        'pboxCTP
        '
        Me.pboxCTP.Location = New System.Drawing.Point(121, 246)
        Me.pboxCTP.Name = "pboxCTP"
        Me.pboxCTP.Size = New System.Drawing.Size(20, 20)
        Me.pboxCTP.TabIndex = 98
        Me.pboxCTP.TabStop = False
        '
        'pboxACT
        '
        Me.pboxACT.Location = New System.Drawing.Point(121, 211)
        Me.pboxACT.Name = "pboxACT"
        Me.pboxACT.Size = New System.Drawing.Size(20, 20)
        Me.pboxACT.TabIndex = 97
        Me.pboxACT.TabStop = False
        '
        'bw1
        '
        Me.bw1.WorkerReportsProgress = True
        '
        'status_panel
        '
        Me.status_panel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.status_panel.Controls.Add(Me.lblConnectionStatus)
        Me.status_panel.Controls.Add(Me.txtServiceMessage)
        Me.status_panel.Controls.Add(Me.lblConnection)
        Me.status_panel.Location = New System.Drawing.Point(10, 477)
        Me.status_panel.Name = "status_panel"
        Me.status_panel.Size = New System.Drawing.Size(812, 109)
        Me.status_panel.TabIndex = 127
        '
        'lblConnectionStatus
        '
        Me.lblConnectionStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblConnectionStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConnectionStatus.ForeColor = System.Drawing.Color.Green
        Me.lblConnectionStatus.Location = New System.Drawing.Point(80, 10)
        Me.lblConnectionStatus.Name = "lblConnectionStatus"
        Me.lblConnectionStatus.Size = New System.Drawing.Size(146, 19)
        Me.lblConnectionStatus.TabIndex = 66
        Me.lblConnectionStatus.Text = "Connected"
        '
        'txtServiceMessage
        '
        Me.txtServiceMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtServiceMessage.ForeColor = System.Drawing.Color.Red
        Me.txtServiceMessage.Location = New System.Drawing.Point(13, 31)
        Me.txtServiceMessage.Multiline = True
        Me.txtServiceMessage.Name = "txtServiceMessage"
        Me.txtServiceMessage.Size = New System.Drawing.Size(794, 65)
        Me.txtServiceMessage.TabIndex = 65
        '
        'lblConnection
        '
        Me.lblConnection.BackColor = System.Drawing.SystemColors.Control
        Me.lblConnection.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConnection.Location = New System.Drawing.Point(13, 9)
        Me.lblConnection.Name = "lblConnection"
        Me.lblConnection.Size = New System.Drawing.Size(61, 19)
        Me.lblConnection.TabIndex = 64
        Me.lblConnection.Text = "Status:"
        '
        'pingTimer
        '
        Me.pingTimer.Interval = 20000
        '
        'pingResult
        '
        Me.pingResult.Location = New System.Drawing.Point(897, 333)
        Me.pingResult.Multiline = True
        Me.pingResult.Name = "pingResult"
        Me.pingResult.Size = New System.Drawing.Size(202, 155)
        Me.pingResult.TabIndex = 128
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(828, 595)
        Me.ControlBox = False
        Me.Controls.Add(Me.pingResult)
        Me.Controls.Add(Me.status_panel)
        Me.Controls.Add(Me.chk_sync_onstart)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.pboxCHK)
        Me.Controls.Add(Me.pbCHK)
        Me.Controls.Add(Me.pboxCRD)
        Me.Controls.Add(Me.pbCRD)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.lblSuperUser)
        Me.Controls.Add(Me.pboxPMT)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.pbPMT)
        Me.Controls.Add(Me.pboxSAL)
        Me.Controls.Add(Me.pass)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtAccountID)
        Me.Controls.Add(Me.pbSAL)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.pboxINV)
        Me.Controls.Add(Me.pbINV)
        Me.Controls.Add(Me.pboxTIM)
        Me.Controls.Add(Me.pbTIM)
        Me.Controls.Add(Me.pboxTAX)
        Me.Controls.Add(Me.pbTAX)
        Me.Controls.Add(Me.pboxTRM)
        Me.Controls.Add(Me.pbTRM)
        Me.Controls.Add(Me.pboxPMD)
        Me.Controls.Add(Me.pbPMD)
        Me.Controls.Add(Me.pboxCLS)
        Me.Controls.Add(Me.pbCLS)
        Me.Controls.Add(Me.pboxITM)
        Me.Controls.Add(Me.pbITM)
        Me.Controls.Add(Me.pboxVEN)
        Me.Controls.Add(Me.pbVEN)
        Me.Controls.Add(Me.pboxEMP)
        Me.Controls.Add(Me.pbEMP)
        Me.Controls.Add(Me.pboxCUS)
        Me.Controls.Add(Me.pbCUS)
        Me.Controls.Add(Me.pboxCTP)
        Me.Controls.Add(Me.pboxACT)
        Me.Controls.Add(Me.pbCTP)
        Me.Controls.Add(Me.pbACT)
        Me.Controls.Add(Me.txtTest2)
        Me.Controls.Add(Me.txtTest)
        Me.Controls.Add(Me.lblBarSalesReceipts)
        Me.Controls.Add(Me.txtResult)
        Me.Controls.Add(Me.lblCTPUPD)
        Me.Controls.Add(Me.btnOpenLogPath)
        Me.Controls.Add(Me.lblCRDUPD)
        Me.Controls.Add(Me.btnLog)
        Me.Controls.Add(Me.lblPMTUPD)
        Me.Controls.Add(Me.lblINVUPD)
        Me.Controls.Add(Me.lblTIMUPD)
        Me.Controls.Add(Me.lblTAXUPD)
        Me.Controls.Add(Me.lblTRMUPD)
        Me.Controls.Add(Me.lblPMDUPD)
        Me.Controls.Add(Me.lblCLSUPD)
        Me.Controls.Add(Me.lblITMUPD)
        Me.Controls.Add(Me.lblVENUPD)
        Me.Controls.Add(Me.lblEMPUPD)
        Me.Controls.Add(Me.lblCUSUPD)
        Me.Controls.Add(Me.lblACTUPD)
        Me.Controls.Add(Me.btnQuit)
        Me.Controls.Add(Me.btnHide)
        Me.Controls.Add(Me.tab1)
        Me.Controls.Add(Me.lblCHKUPD)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "QuadeTo Server"
        Me.tab1.ResumeLayout(False)
        Me.pgMain.ResumeLayout(False)
        Me.pgMain.PerformLayout()
        CType(Me.authCheckBusy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.app_logo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pgSynch.ResumeLayout(False)
        Me.pgSynch.PerformLayout()
        CType(Me.pboxCHK, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxCRD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxPMT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxSAL, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxINV, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxTIM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxTAX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxTRM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxPMD, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxCLS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxITM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxVEN, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxEMP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxCUS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxCTP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pboxACT, System.ComponentModel.ISupportInitialize).EndInit()
        Me.status_panel.ResumeLayout(False)
        Me.status_panel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
