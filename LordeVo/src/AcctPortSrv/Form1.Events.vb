' Handles the main window's events: startup, settings that persist as they are edited, manual and
' timed syncs, a full data rebuild, server check-ins and progress bar upkeep. Form1_Load migrates
' settings, picks the window title and logo, prepares the log writer and data folder, then calls
' Startup_Checks; Timer2 repeats the settings migration and the checks once when it fires. Form
' fields shared with the rest of the class, such as web_server, the last_sync_* marks and the
' logging flags, carry state between handlers. The login test runs on the bw1 background worker
' and reaches the window through the ChangePictureVisibility delegate, which Form1_Load creates
' before any button can start the worker.
Imports System.Xml
Imports System.Drawing.Imaging
Imports AcctPort
Imports Newtonsoft.Json

Namespace AcctPortSrv
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Looks up the account named "Accounts Payable" through Account.LoadByName. When it is found,
    ''' its RefID and Name go into chk_account_id and chk_account_name and flag_account_check is
    ''' cleared. When it is not found, flag_account_check is set and the two stored values keep
    ''' whatever they held before.
    ''' </summary>
    Private Sub SetQBCheckAccount()
        ' check for accounts payable account to link to expenses
        Dim dAct As Account
        dAct = New Account
        With dAct
            If .LoadByName("Accounts Payable") = True Then
                chk_account_id = dAct.RefID
                chk_account_name = dAct.Name
                flag_account_check = False
            Else
                flag_account_check = True
            End If
        End With
        dAct = Nothing
    End Sub

    ''' <summary>
    ''' Disabling the timer first makes this a one-shot handler, so the migration and Startup_Checks
    ''' run once per enable rather than on every interval.
    ''' </summary>
    Private Sub Timer2_Tick(sender As System.Object, e As System.EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False

        'check for newly upgraded settings.   if settings need to be refreshed, they would have the flag call_upgrade set to true
        If My.Settings.CallUpgrade Then
            ' Upgrade copies values from the previous version's settings. Clearing CallUpgrade and
            ' saving ensures the copy happens only once, so later values are not overwritten by
            ' old ones.
            My.Settings.Upgrade()
            My.Settings.CallUpgrade = False
            My.Settings.Save()
        End If

        Startup_Checks()

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Must be created before bw1 can run, because bw1_DoWork invokes this delegate and would
        ' fail on Nothing.
        ChangePictureVisibility = New PictureVisibilityDelegate(AddressOf Me.ChangeVisibility)

        'need to migrate settings when upgrading with clickonce.  
        If My.Settings.CallUpgrade Then
            My.Settings.Upgrade()
            My.Settings.CallUpgrade = False
            My.Settings.Save()
        End If

        ' A stored server is read back the way txtServer_TextChanged writes it, setting web_server.
        If My.Settings.server <> "" Then txtServer.Text = My.Settings.server

        Dim bolTempSetting As Boolean = False
        Dim strTempSetting As String = "42521055" 'set this to whatever you want temporarily
        Dim strAcctID As String = My.Settings.account_id
        If bolTempSetting = True Then My.Settings.account_id = strTempSetting

        Dim reg_app_path As String
        Dim reg_win_path As String
        Dim reg_run_path As String
        Dim reg_prod_path As String
        Dim reg_nt As Microsoft.Win32.RegistryKey
        Dim reg_win As Microsoft.Win32.RegistryKey

        Select Case My.Settings.account_id
            Case "42520593"
                Me.Text = "QuadeTo Sync (version " & Application.ProductVersion & ")  Server: " & web_server
                app_logo.BackgroundImage = My.Resources.AppLogo
                app_logo.Width = 273
                app_logo.Height = 120
                app_logo.BackgroundImageLayout = ImageLayout.Center
                app_logo.Visible = True
            Case "42520597"
                Me.Text = "Riverbend Sync (version " & Application.ProductVersion & ")"
                app_logo.BackgroundImage = My.Resources.AppLogo42520597
                app_logo.Visible = True
            Case "42520627"
                Me.Text = "Harborview Sync (version " & Application.ProductVersion & ")"
                app_logo.BackgroundImage = My.Resources.AppLogo42520627
                app_logo.Visible = True
            Case "42521055"
                Me.Text = "Lakeside Sync (version " & Application.ProductVersion & ")"
                app_logo.BackgroundImage = My.Resources.AppLogo42521055
                app_logo.Visible = True
            Case Else
                Me.Text = "QuadeTo Sync (version " & Application.ProductVersion & ")"
                app_logo.BackgroundImage = My.Resources.AppLogo
                app_logo.Width = 273
                app_logo.Height = 120
                app_logo.BackgroundImageLayout = ImageLayout.Center
                app_logo.Visible = True
        End Select
        If bolTempSetting = True Then My.Settings.account_id = strAcctID

        ' Turns off the WinForms check that throws when a control is touched from a thread other
        ' than the one that created it.
        Form1.CheckForIllegalCrossThreadCalls = False

        SplashScreen1.SetLabel1("initializing...", 0)
        ' Both calls pass ThreadDelay to SplashScreen1, alongside a step number of 2.
        SplashScreen1.SetLabel2("", 2, ThreadDelay)
        SplashScreen1.SetProgressValue(2, ThreadDelay)

        ListBox1.Visible = False

        SyncLogWriter = New LogWriter()
        enable_logging = True

        ' If no item of ComboXHours equals syncevery, the selection is left as it is. Setting
        ' SelectedIndex fires SelectedIndexChanged, which writes the same value back to syncevery.
        For i As Integer = 0 To ComboXHours.Items.Count - 1
            If ComboXHours.Items.Item(i) = My.Settings.syncevery Then
                ComboXHours.SelectedIndex = i
                Exit For
            End If
        Next

        ' Both keys are opened read-only. reg_nt supplies the Windows product name and install
        ' path, and reg_win supplies the common files folder for older systems.
        reg_nt = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion", False)
        reg_win = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion", False)
        reg_prod_path = reg_nt.GetValue("ProductName")
        reg_run_path = reg_nt.GetValue("PathName")
        ' Keeps the first three characters of the install path, the drive root such as "C:\", to
        ' which the public users folder is appended below.
        reg_run_path = Microsoft.VisualBasic.Left(reg_run_path, 3)

        ' InStr returns a position or 0, so the Or of the two positions is nonzero exactly when
        ' either name appears in the product name.
        If InStr(reg_prod_path, "Vista") Or InStr(reg_prod_path, "Windows 7") Then
            ' Vista path
            reg_app_path = reg_run_path & "Users\Public\QuadeTo.com Server"
        Else
            'XP, 2k, nt, 
            reg_win_path = reg_win.GetValue("CommonFilesDir")
            reg_app_path = reg_win_path & "\QuadeTo.com Server"
        End If
        reg_nt.Close()
        reg_win.Close()

        'new path for client location
        appDataPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & "\QuadeTo Sync"
        If Not System.IO.Directory.Exists(appDataPath) Then
            System.IO.Directory.CreateDirectory(appDataPath)
        End If

        Startup_Checks()

    End Sub

    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles Button4.Click
        ' The IsBusy test keeps RunWorkerAsync from being called while a test is already running,
        ' which would throw. Because the operator is And, not AndAlso, Check_Params is still
        ' evaluated when the worker is busy.
        If Check_Params = True And Not bw1.IsBusy Then
            'must run async so connectivity can be updated in GUI
            bw1.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' This handler and sync_combo_SelectedIndexChanged keep the two combos on the same index. Each
    ''' one assigns only when the indices differ, so the change event the assignment raises finds
    ''' them equal and stops, avoiding endless recursion. If one list lacks the index, the exception
    ''' from the assignment is discarded.
    ''' </summary>
    Private Sub combo_sync_reset_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles combo_sync_reset.SelectedIndexChanged
        Try
            If combo_sync_reset.SelectedIndex <> sync_combo.SelectedIndex Then
                sync_combo.SelectedIndex = combo_sync_reset.SelectedIndex
            End If
        Catch ex As Exception

        End Try
        ' Runs even when mirroring failed, so last_sync_item always follows this combo's own
        ' selection.
        last_sync_item = combo_sync_reset.SelectedItem
    End Sub

    Private Sub btnSyncReset_Click(sender As System.Object, e As System.EventArgs) Handles btnSyncReset.Click
        Dim f As frmSyncReset
        f = New frmSyncReset
        f.ShowDialog()

    End Sub

    ''' <summary>
    ''' Opens the list on any click in the box, not only on the arrow. The handler at 174 does the
    ''' same for combo_sync_reset.
    ''' </summary>
    Private Sub sync_combo_Click(sender As System.Object, e As System.EventArgs) Handles sync_combo.Click
        sync_combo.DroppedDown = True
    End Sub

    Private Sub combo_sync_reset_Click(sender As System.Object, e As System.EventArgs) Handles combo_sync_reset.Click
        combo_sync_reset.DroppedDown = True
    End Sub

    Private Sub sync_combo_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles sync_combo.SelectedIndexChanged
        Try
            If sync_combo.SelectedIndex <> combo_sync_reset.SelectedIndex Then
                combo_sync_reset.SelectedIndex = sync_combo.SelectedIndex
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Handles the full rebuild. It resets every per-list sync mark so that the next sync fetches
    ''' master lists completely and transactions for data_months back. Check_Service_Status runs
    ''' before the one-per-day check.
    ''' </summary>
    Private Sub Button6_Click_1(sender As System.Object, e As System.EventArgs) Handles Button6.Click

        'Get status of server; ie. no updates allowed
        'critical updates must be run
        Check_Service_Status()

        ' DateDiff with DateInterval.Day counts calendar-day boundaries, not elapsed hours. A
        ' rebuild at 23:00 allows another at 01:00 the next day (difference 1), while one at 01:00
        ' blocks until the next midnight.
        If DateDiff(DateInterval.Day, last_full_build, Now) > 0 Then

            If MsgBox("This will refresh all data.  This is a time and resource intensive procedure.  This procedure should only be used when directed by support personnel or if online data appears corrupt.  Do you wish to continue?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

                Dim last_full_build_all As DateTime
                Dim last_full_build_trans As DateTime


                ' A fixed, far-past date parsed with invariant culture, so every record in the
                ' master lists counts as changed since the last sync.
                last_full_build_all = DateTime.ParseExact("1/1/1980 00:00:00 AM", "M/d/yyyy h:mm:ss tt", System.Globalization.DateTimeFormatInfo.InvariantInfo)
                ' Transactions reach back only data_months. With data_months = 6, the mark becomes
                ' six months before now.
                last_full_build_trans = DateAdd(DateInterval.Month, -data_months, Now)

                ' The marks are changed only when the connection succeeds. A declined prompt or a
                ' failed connection leaves every mark and last_full_build as they were, and does
                ' not start the one-day lockout.
                If CheckQuickBooksConnection() Then

                    ' Each mark is set in memory for the next sync, persisted through
                    ' SetClientSyncSetting, and shown as the tooltip of its progress bar. pbCTP
                    ' shares the customer mark.
                    last_sync_cus = last_full_build_all 'get all
                    SetClientSyncSetting("last_sync_cus", last_full_build_all)
                    ttip1.SetToolTip(pbCUS, last_sync_cus)
                    ttip1.SetToolTip(pbCTP, last_sync_cus)
                    last_sync_act = last_full_build_all
                    SetClientSyncSetting("last_sync_act", last_full_build_all)
                    ttip1.SetToolTip(pbACT, last_sync_act)
                    last_sync_emp = last_full_build_all
                    SetClientSyncSetting("last_sync_emp", last_full_build_all)
                    ttip1.SetToolTip(pbEMP, last_sync_emp)
                    last_sync_ven = last_full_build_all
                    SetClientSyncSetting("last_sync_ven", last_full_build_all)
                    ttip1.SetToolTip(pbVEN, last_sync_ven)
                    last_sync_itm = last_full_build_all
                    SetClientSyncSetting("last_sync_itm", last_full_build_all)
                    ttip1.SetToolTip(pbITM, last_sync_itm)
                    last_sync_cls = last_full_build_all
                    SetClientSyncSetting("last_sync_cls", last_full_build_all)
                    ttip1.SetToolTip(pbCLS, last_sync_cls)
                    last_sync_pmd = last_full_build_all
                    SetClientSyncSetting("last_sync_pmd", last_full_build_all)
                    ttip1.SetToolTip(pbPMD, last_sync_pmd)
                    last_sync_trm = last_full_build_all
                    SetClientSyncSetting("last_sync_trm", last_full_build_all)
                    ttip1.SetToolTip(pbTRM, last_sync_trm)
                    last_sync_tax = last_full_build_all
                    SetClientSyncSetting("last_sync_tax", last_full_build_all)
                    ttip1.SetToolTip(pbTAX, last_sync_tax)

                    last_sync_inv = last_full_build_trans 'get transactions for the configured number of months before now
                    SetClientSyncSetting("last_sync_inv", last_full_build_trans)
                    ttip1.SetToolTip(pbINV, last_sync_inv)
                    last_sync_sal = last_full_build_trans
                    SetClientSyncSetting("last_sync_sal", last_full_build_trans)
                    ttip1.SetToolTip(pbSAL, last_sync_sal)
                    last_sync_pay = last_full_build_trans
                    SetClientSyncSetting("last_sync_pay", last_full_build_trans)
                    ttip1.SetToolTip(pbPMT, last_sync_pay)
                    last_sync_crd = last_full_build_trans
                    SetClientSyncSetting("last_sync_crd", last_full_build_trans)
                    ttip1.SetToolTip(pbCRD, last_sync_crd)

                    last_full_build = Now
                    SetClientSyncSetting("last_full_build", Now)

                    ' Rebuilds the connection string from the application name and QBXMLV.
                    QBCS = "ApplicationName='QuadeTo' QBXMLVersion='" & QBXMLV & "'"

                    Me.Refresh()

                Else

                    MsgBox("Unable to connect to QuickBooks.  Make sure QuickBooks is running.", MsgBoxStyle.Exclamation)

                End If

            End If
        Else

            MsgBox("A full rebuild can only be run once within a 24 hour period.  " &
                    "You can try running the process again after " & DateAdd(DateInterval.Day, 1, last_full_build), MsgBoxStyle.Exclamation)

        End If
    End Sub

    Private Sub chk_sync_onstart_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chk_sync_onstart.CheckedChanged
        If chk_sync_onstart.Checked Then
            sync_onstart = True
        Else
            sync_onstart = False
        End If
    End Sub

    Private Sub chk_logging_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chk_logging.CheckedChanged
        If chk_logging.Checked Then
            enable_logging = True
        Else
            enable_logging = False

        End If
    End Sub

    Private Sub chk_logtoscreen_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chk_logtoscreen.CheckedChanged
        If chk_logtoscreen.Checked Then
            logtoscreen = True
        Else
            ' Turning screen logging off also empties the on-screen log, so stale lines do not
            ' remain.
            ListBox1.Items.Clear()
            logtoscreen = False
        End If
    End Sub

    ''' <summary>
    ''' Advances CurrPBar by 5 on each tick. Once Value would pass Maximum, the assignment throws
    ''' and the exception is discarded, so the bar stays at its last value. A CurrPBar of Nothing is
    ''' also discarded.
    ''' </summary>
    Private Sub pbTimer_Tick(sender As System.Object, e As System.EventArgs) Handles pbTimer.Tick
        Try
            CurrPBar.Value = CurrPBar.Value + 5
            Me.Refresh()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sets each progress bar to zero. Most bars also get Refresh, which repaints at once instead
    ''' of waiting for the message loop.
    ''' </summary>
    Private Sub ClearBars()
        pbACT.Value = 0
        pbACT.Refresh()

        pbCTP.Value = 0
        pbCTP.Refresh()

        pbCUS.Value = 0
        pbCUS.Refresh()

        pbEMP.Value = 0
        pbEMP.Refresh()

        pbVEN.Value = 0
        pbVEN.Refresh()

        pbITM.Value = 0
        pbITM.Refresh()

        pbCLS.Value = 0
        pbCLS.Refresh()

        pbPMD.Value = 0
        pbPMD.Refresh()

        pbTRM.Value = 0
        pbTRM.Refresh()

        pbTAX.Value = 0
        pbTAX.Refresh()

        pbTIM.Value = 0
        pbTIM.Refresh()

        pbINV.Value = 0
        pbINV.Refresh()

        pbSAL.Value = 0
        pbSAL.Refresh()

        pbPMT.Value = 0

        pbCRD.Value = 0
        pbCRD.Refresh()

        pbCHK.Value = 0
        pbCHK.Refresh()

    End Sub

    Private Sub btnLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLog.Click

        ' Toggles the log list. Each time it is shown, it is moved to (4, 207).
        If LogView = False Then
            LogView = True
            ListBox1.Location = New Point(4, 207)
            ListBox1.Visible = True
        Else
            LogView = False
            ListBox1.Visible = False
        End If

    End Sub

    Private Sub ListBox1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseDoubleClick
        MsgBox(ListBox1.Text, MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' Turns a CustomerQueryRs response into "ListID,Balance,TotalBalance" entries joined by "|".
    ''' Two customers give "A,1200.50,1500.00|B,0.00,0.00". With no CustomerRet elements it returns
    ''' "". A missing CustomerQueryRs node, or a customer lacking any of the three children, raises
    ''' NullReferenceException to the caller.
    ''' </summary>
    Private Function ParseCustomerBalanceXML(ByVal sXML As String) As String
        Dim Amount As String
        Dim first_row As Boolean
        Dim Id As String
        Dim Index As Integer
        Dim TempNode As XmlNode
        Dim TempNode3 As XmlNode

        ' returns ListID, balance and total balance of each customer, one customer per "|"-separated entry

        Dim xml As String = ""
        ' first_row puts the "|" separator between entries, never before the first.
        first_row = True

        Dim xmlDocument As XmlDocument = New XmlDocument()
        Dim xmlList As XmlNodeList
        xmlDocument.LoadXml(sXML)
        Dim xmlNode As XmlNode = xmlDocument.SelectSingleNode("/QBXML/QBXMLMsgsRs/CustomerQueryRs")


        xmlList = xmlNode.SelectNodes("CustomerRet")
        For Index = 0 To xmlList.Count - 1

            If Not first_row Then
                xml = xml + "|"
            Else
                first_row = False
            End If
            TempNode = xmlList(Index).SelectSingleNode("ListID")
            Id = TempNode.InnerXml

            TempNode = xmlList(Index).SelectSingleNode("Balance")
            Amount = TempNode.InnerXml
            ' Commas must go because the comma separates fields. "1,200.50" would otherwise split
            ' into two values, and "$" is stripped so the amount stays numeric.
            Amount = Replace(Amount, "$", "")
            Amount = Replace(Amount, ",", "")

            TempNode3 = xmlList(Index).SelectSingleNode("TotalBalance")
            Dim tb As String
            tb = TempNode3.InnerXml
            tb = Replace(tb, "$", "")
            tb = Replace(tb, ",", "")

            xml = xml & Id & "," & Amount & "," & tb

        Next

        Return xml
    End Function


    ''' <summary>
    ''' Same format and failure rules as ParseCustomerBalanceXML, applied to InvoiceQueryRs and
    ''' InvoiceRet elements. For example, an invoice with 250.00 still owed and 50.00 applied gives
    ''' "T,250.00,50.00".
    ''' </summary>
    Private Function ParseInvoiceBalanceXML(ByVal sXML As String) As String
        Dim Amount As String
        Dim first_row As Boolean
        Dim Index As Integer
        Dim TempNode As XmlNode

        ' returns TxnID, remaining balance and applied amount of each invoice, one invoice per "|"-separated entry

        Dim xml As String = ""
        Dim TXNID As String
        first_row = True

        Dim xmlDocument As XmlDocument = New XmlDocument()
        Dim xmlList As XmlNodeList
        xmlDocument.LoadXml(sXML)
        Dim xmlNode As XmlNode = xmlDocument.SelectSingleNode("/QBXML/QBXMLMsgsRs/InvoiceQueryRs")
        Dim br As String

        xmlList = xmlNode.SelectNodes("InvoiceRet")
        For Index = 0 To xmlList.Count - 1

            If Not first_row Then
                xml = xml + "|"
            Else
                first_row = False
            End If
            TempNode = xmlList(Index).SelectSingleNode("TxnID")
            TXNID = TempNode.InnerXml

            TempNode = xmlList(Index).SelectSingleNode("BalanceRemaining")
            br = TempNode.InnerXml
            br = Replace(br, "$", "")
            br = Replace(br, ",", "")

            TempNode = xmlList(Index).SelectSingleNode("AppliedAmount")
            Amount = TempNode.InnerXml
            Amount = Replace(Amount, "$", "")
            Amount = Replace(Amount, ",", "")

            xml = xml & TXNID & "," & br & "," & Amount

        Next

        Return xml
    End Function

    ''' <summary>
    ''' Closing takes one of three paths. With blnFastClose, the form closes at once and the tray
    ''' icon is removed. With blnCloseNow, settings are written first and then the form closes.
    ''' Otherwise the close is cancelled and the window hides to the tray icon, so the timers keep
    ''' running.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If blnFastClose Then
            NIcon.Dispose()
        Else
            If blnCloseNow Then
                WriteSettings()
                NIcon.Dispose()
            Else
                e.Cancel = True
                Me.Hide()
                NIcon.Visible = True
            End If
        End If
    End Sub

    Private Sub ComboXHours_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboXHours.SelectedIndexChanged
        ' Stores the displayed text, not the index. Form1_Load matches that text against the list
        ' items to restore the selection.
        My.Settings.syncevery = ComboXHours.Text
    End Sub

    ''' <summary>
    ''' Fires a sync once NextSyncTime has passed, when the difference in seconds is positive.
    ''' </summary>
    Private Sub timerAutoSync_Tick(sender As System.Object, e As System.EventArgs) Handles timerAutoSync.Tick
        Dim secs As Integer
        secs = DateDiff(DateInterval.Second, NextSyncTime, Now)

        If secs > 0 Then
            ' Moving NextSyncTime three days ahead before syncing stops later ticks from starting
            ' another sync while this one runs. It also stops them from re-showing the failure
            ' message after a failed login.
            NextSyncTime = DateAdd(DateInterval.Day, 3, Now)
            lblNextSyncAt.Visible = False
            lblNextTime.Visible = False

            Check_Service_Status()
            If Test_Login(sync_key.Text, True) Then
                ' blnDoSyncUpdate is False only for this one account ID and True for every other.
                If txtAccountID.Text <> "42520597" Then
                    blnDoSyncUpdate = True
                Else
                    blnDoSyncUpdate = False
                End If
                blnSingleItemSync = False
                SyncData()
            Else
                MsgBox("Authentication failed.  Check account ID and password.")
            End If
        End If

    End Sub

    Private Sub btnOpenLogPath_Click(sender As System.Object, e As System.EventArgs) Handles btnOpenLogPath.Click
        OpenLogFolder(appDataPath)
    End Sub

    Public Sub OpenLogFolder(FolderPath As String)
        ' Hands the folder path to explorer.exe as its argument, opening a window on that folder.
        System.Diagnostics.Process.Start("explorer.exe", FolderPath)
    End Sub

    Private Sub Button7_Click(sender As System.Object, e As System.EventArgs) Handles Button7.Click
        ClearBars()
    End Sub

    Private Sub timerClearBars_Tick(sender As System.Object, e As System.EventArgs) Handles timerClearBars.Tick
        ' One-shot: the timer disables itself so the bars are cleared once per enable.
        timerClearBars.Enabled = False
        ClearBars()
    End Sub

    Public Delegate Sub PictureVisibilityDelegate(ByVal visibility As Boolean)

    ''' <summary>
    ''' Draws img scaled to width by height, using a default (identity) ColorMatrix whose alpha
    ''' factor Matrix33 is set to opacityvalue. With 0.5, a fully opaque pixel ends with half its
    ''' alpha, and colors are unchanged. The returned Bitmap is new and belongs to the caller. The
    ''' Graphics and ImageAttributes objects are disposed.
    ''' </summary>
    Public Shared Function ChangeOpacity(ByVal img As System.Drawing.Image, ByVal width As Integer, ByVal height As Integer, ByVal opacityvalue As Single) As Bitmap
        Dim bmp As New Bitmap(width, height) ' Determining Height and Width of the Image
        Using g As Graphics = Graphics.FromImage(bmp), imgAttribute As New ImageAttributes()
            Dim colormatrix As New ColorMatrix()
            colormatrix.Matrix33 = opacityvalue
            imgAttribute.SetColorMatrix(colormatrix, ColorMatrixFlag.[Default], ColorAdjustType.Bitmap)
            g.DrawImage(img, New Rectangle(0, 0, bmp.Width, bmp.Height), 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, imgAttribute)
        End Using
        Return bmp
    End Function

    Private Sub bw1_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles bw1.DoWork
        ' Runs on the worker thread, so each visibility change is marshalled to the UI thread with
        ' Invoke. The value is True for the duration of Test_Login and False in both outcomes
        ' before the message is shown.
        Me.Invoke(ChangePictureVisibility, New Object() {True})
        If Test_Login(sync_key.Text, True) = True Then
            Me.Invoke(ChangePictureVisibility, New Object() {False})
            MsgBox("Authentication test successful")
        Else
            Me.Invoke(ChangePictureVisibility, New Object() {False})
            MsgBox("Authentication test failed")
        End If
    End Sub

    Private Sub bw1_RunWorkerCompleted(sender As System.Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bw1.RunWorkerCompleted

    End Sub


    Private Sub MotherShipPing()
        Dim postdata As String
        Dim fUrl As String
        Dim ServerResponse As String
        Dim jr As jsonResult

        ' Checks in only when a sync key is present and blnTestLogin is set. Otherwise the label
        ' and the stored versions keep their previous values.
        If sync_key.Text <> "" And blnTestLogin Then

            pingResult.Text = ""
            fUrl = web_server & "/ws2/synch/syncCheckin.html"
            ' The key and the version go in a form-encoded body to the check-in page under
            ' web_server, through Post2GALDETEC.
            postdata = "synckey=" & sync_key.Text & "&version=" & Application.ProductVersion
            ServerResponse = Post2GALDETEC(fUrl, postdata)

            Try
                ' An empty or non-JSON response, or a null result, raises an exception here or at
                ' jr.result_code, and the Catch reports it as not connected. pingResult shows the
                ' raw response for codes 0 and 1.
                jr = JsonConvert.DeserializeObject(Of jsonResult)(ServerResponse)
                pingResult.Text = ServerResponse
                ' Code 0 stores the minimum and stable versions and the service message and shows
                ' connected. Code 1 logs the server's error. Any other code leaves the connection
                ' label unchanged.
                Select Case jr.result_code
                    Case 0
                        min_version = jr.min_sync_version
                        stable_version = jr.stable_sync_version
                        server_message = jr.service_message
                        txtServiceMessage.Text = server_message
                        lblConnectionStatus.ForeColor = Color.Green
                        lblConnectionStatus.Text = "Connected"

                    Case 1
                        'Error reported by the server
                        WriteLog("Server Ping Error: " & jr.error_message)
                        lblConnectionStatus.ForeColor = Color.Red
                        lblConnectionStatus.Text = "Not Connected"
                End Select
            Catch ex As Exception
                WriteLog("Server Ping Error: " & ex.Message)
                lblConnectionStatus.ForeColor = Color.Red
                lblConnectionStatus.Text = "Not Connected"
            End Try
        End If


    End Sub


    Private Sub pingTimer_Tick(sender As System.Object, e As System.EventArgs) Handles pingTimer.Tick
        MotherShipPing()
    End Sub

    Private Sub txtServer_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtServer.TextChanged
        My.Settings.server = txtServer.Text
        web_server = "https://" & txtServer.Text
    End Sub

    Private Sub sync_key_TextChanged(sender As System.Object, e As System.EventArgs) Handles sync_key.TextChanged
        ' Saved on every keystroke. timerAutoSync, bw1 and MotherShipPing read sync_key.Text
        ' directly, so they use the current text.
        My.Settings.sync_key = sync_key.Text
    End Sub

End Class
End Namespace
