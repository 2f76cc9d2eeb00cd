' Drives the form's synchronization work: it loads and saves local settings, asks the server for
' service status, posts form-encoded requests, and runs each sync step on a background thread.
' Each Start_Update_* routine replaces the shared sync_thread field with a new thread and turns on
' ThreadTimer. That timer polls the thread's state and keeps the sync, quit and reset buttons
' disabled until the thread reaches Stopped. Update_All runs the update steps in a fixed order on
' that thread, then hands its final UI changes back to the UI thread through Invoke. Server
' replies come through Post2GALDETEC and are parsed either as ADO recordsets loaded from a stream
' or as JSON. Hiding, restoring and quitting move visibility between the form and the tray icon.
Imports Logger
Namespace AcctPortSrv
Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    ' This form contains the user interface for users to schedule synchronizations and monitor the logfile

    Public Sub ChangeVisibility(ByVal visibility As Boolean)
        Me.authCheckBusy.Visible = visibility
    End Sub
    ''' <summary>
    ''' Fills the shared setting_version, setting_version_date, setting_notes, setting_active,
    ''' InstallerFile and server_message fields from the check_service reply. On every failure path
    ''' setting_active ends False and setting_notes holds the reason.
    ''' </summary>
    Private Sub Get_Service_Settings()
        ' Contact server for information and updates
        WriteLog("Checking Service...")
        Dim sURL As String
        ' The request goes to web_server's check_service page with an empty form body, so only the
        ' URL selects what the server returns.
        sURL = web_server & "/ws2/synch/check_service.html"
        Dim oStream, oRS1 As Object, sMsg As String
        Dim postdata As String
        postdata = ""

        ' Post2GALDETEC traps exceptions from the upload itself, so this handler only sees errors
        ' raised outside that inner Try, such as while encoding the body or preparing the client.
        Try
            sMsg = Post2GALDETEC(sURL, postdata)
        Catch ex As Exception
            sMsg = ""
            server_message = ""
            setting_active = False
            setting_notes = "The service is temporarily unavailable."
            WriteLog("The service is temporarily unavailable.")
            Exit Sub
        End Try

        ' Post2GALDETEC returns "" on any failure, so an empty reply ends the check with the
        ' service marked inactive.
        If Strings.Left(sMsg, 5) = "" Then
            setting_active = False
            setting_notes = "The service could not be reached.  Check your network and/or internet settings."
            WriteLog("The service could not be reached.")
            server_message = ""
            Exit Sub
        End If

        ' The reply is treated as a persisted ADO recordset. It is written into an ADODB.Stream as
        ' text and rewound to position 0 so Recordset.Open reads it from the start. The stream is
        ' closed once the recordset has been opened from it.
        Try
            oStream = CreateObject("ADODB.Stream")
            oStream.Open()
            oStream.WriteText(sMsg)
            oStream.Position = 0
            oRS1 = CreateObject("ADODB.Recordset")
            oRS1.Open(oStream)
            oStream.Close()
            oStream = Nothing
            ' Only the first row is read; an empty recordset is handled the same way as an
            ' unavailable service.
            If Not oRS1.EOF Then
                setting_version = oRS1("current_server_version").Value
                setting_version_date = oRS1("current_server_release_date").Value
                WriteLog("Service Version " & setting_version & ", Published " & setting_version_date)
                setting_notes = oRS1("service_notes").Value
                InstallerFile = oRS1("InstallerFile").Value
                ' service_active is compared with the number 1, so any other numeric value,
                ' including 0, leaves the service marked inactive.
                If oRS1("service_active").Value = 1 Then
                    setting_active = True
                Else
                    setting_active = False
                End If
                ' blnServiceMessage marks a message the user has not seen yet. While
                ' server_message is empty or Nothing, any non-empty message counts as new; after
                ' that, only a message that differs from the stored one does. For example, a
                ' stored "Maintenance" and a reply of "Maintenance" give False, while a changed
                ' text gives True.
                If server_message = Nothing Then
                    If oRS1("service_message").Value <> "" Then
                        blnServiceMessage = True
                    Else
                        blnServiceMessage = False
                    End If
                Else
                    If server_message <> oRS1("service_message").Value Then
                        blnServiceMessage = True
                    Else
                        blnServiceMessage = False
                    End If
                End If
                ' The message is stored so that the next check compares against it.
                server_message = oRS1("service_message").Value
            Else
                server_message = ""
                setting_active = False
                setting_notes = "The service is temporarily unavailable."
            End If
            oRS1.Close()
            oRS1 = Nothing

        Catch ex As Exception
            ' Errors from opening the recordset or reading its fields are reported only through
            ' setting_notes and are not written to the log, unlike the two earlier failure paths.
            setting_active = False
            setting_notes = "The service could not be reached.  Check your network and/or internet settings. Error: " & ex.Message
            Exit Sub
        End Try

    End Sub
    ''' <summary>
    ''' Returns the first Length characters. A Length greater than the string's length throws
    ''' instead of truncating: a 3-character value with Length 5 raises, while Length 3 returns the
    ''' whole string.
    ''' </summary>
    Private Function Leftstring(ByVal Value As String, ByVal Length As Integer) As String
        If Value.Length < Length Then
            'The length provided was longer than that of the string. 
            'This is an error condition and the sensible thing to do is raise an exception. 
            Throw New Exception("The length provided was longer than that of the string.")
        End If
        Return Value.Substring(0, Length)
    End Function
    Private Function RightString(ByVal Value As String, ByVal Length As Integer) As String
        If Value.Length < Length Then
            'The length provided was longer than that of the string. 
            'This is an error condition and the sensible thing to do is raise an exception. 
            Throw New Exception("The length provided was longer than that of the string.")
        End If
        ' The substring starts at Value.Length - Length. For "ABCDEF" and 2, the start is 4, which
        ' gives "EF"; a Length equal to the string's length returns all of it.
        Return Value.Substring(Value.Length - Length)
    End Function
    ''' <summary>
    ''' Copies saved settings into the text boxes and the shared fields while reporting progress on
    ''' the splash screen. Empty password or account ID values are replaced with fixed defaults in
    ''' My.Settings, but those defaults are not saved here because Save is not called.
    ''' </summary>
    Private Sub ReadSettings()
        SplashScreen1.SetLabel1("Getting Local Settings", 200)
        Dim mysets As My.MySettings
        mysets = My.Settings
        If mysets.pass = "" Then mysets.pass = "12345"
        If mysets.account_id = "" Then mysets.account_id = "9999999"
        pass.Text = mysets.pass
        txtAccountID.Text = mysets.account_id
        account_id = mysets.account_id
        sync_key.Text = mysets.sync_key
        chk_account_name = mysets.chk_account_name
        chk_account_id = mysets.chk_account_id
        ' Both logging flags are set to True whatever was saved, and the two check boxes are made
        ' to match them.
        enable_logging = True
        logtoscreen = True
        If enable_logging Then chk_logging.Checked = True Else chk_logging.Checked = False
        If logtoscreen Then chk_logtoscreen.Checked = True Else chk_logtoscreen.Checked = False
        blnSyncTips = False
        mysets = Nothing
        ' Progress step 4 and the "Successful" label mark the end of the local-settings stage of
        ' the splash sequence.
        SplashScreen1.SetProgressValue(4, ThreadDelay)
        SplashScreen1.SetLabel2("Successful", 0, ThreadDelay)
    End Sub
    ''' <summary>
    ''' Posts one named date setting for this sync key, with the date sent as Unix time through
    ''' DateTimeToUnixTime. It returns True only when the JSON reply has result_code 0; otherwise
    ''' the server's error_message is logged and it returns False.
    ''' </summary>
    Function SetClientSyncSetting(ByVal setting_name As String, ByVal setting_date As Date) As Boolean
        'Store one client sync setting on the server
        Dim sql, sResp, sURL As String
        sURL = web_server & "/ws2/synch/setClientSetting.html"
        Dim rtn As jsonResult

        Dim postdata As String = "synckey=" & sync_key.Text & _
                                 "&nam=" & setting_name & _
                                 "&val=" & DateTimeToUnixTime(setting_date)
        sResp = Post2GALDETEC(sURL, postdata)

        ' An empty or unparsable reply from Post2GALDETEC surfaces as an exception here, so it is
        ' logged and the function returns False instead of throwing to the caller.
        Try
            rtn = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Module1.jsonResult)(sResp)
            If rtn.result_code = 0 Then
                Return True
            Else
                WriteLog(rtn.error_message)
                Return False
            End If
        Catch ex As Exception
            WriteLog("Error: " & ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' An HttpWebRequest variant of Post2GALDETEC. It sends a UTF-8 form body with a five-minute
    ''' timeout and uses a new cookie container on each call, so no cookies carry over between
    ''' requests. On failure it logs Err.Description and returns an empty string, the same failure
    ''' signal Post2GALDETEC uses.
    ''' </summary>
    Function Post2GALDETEC2(ByVal sURL As String, ByVal postdata As String) As String
        ' Send information to the server and get a response
        Dim strReturn As String = ""
        Try
            Dim Encoding As System.Text.UTF8Encoding
            Dim cc As System.Net.CookieContainer
            cc = New System.Net.CookieContainer
            Encoding = New System.Text.UTF8Encoding
            Dim postByteArray() As Byte = Encoding.GetBytes(postdata)

            Dim req As System.Net.HttpWebRequest = System.Net.WebRequest.Create(sURL)
            req.Timeout = 300000  'OK timeout = 5 minutes
            req.Method = "POST"
            req.KeepAlive = True
            req.CookieContainer = cc
            req.ContentType = "application/x-www-form-urlencoded"
            req.UserAgent = "Mozilla/5.0 (Windows; U; Windows NT 6.1; ru; rv:1.9.2.3) Gecko/20100401 Firefox/4.0 (.NET CLR 3.5.30729)"
            ' ContentLength is the UTF-8 byte count, not the string length, because non-ASCII
            ' characters take more than one byte.
            req.ContentLength = postByteArray.Length

            ' The request stream is written and closed before GetResponse, so the whole body has
            ' been sent when the response is requested.
            Dim postStream As System.IO.Stream = req.GetRequestStream
            postStream.Write(postByteArray, 0, postByteArray.Length)
            postStream.Close()

            ' The Using block disposes both the reader and the response, which releases the
            ' connection even when reading fails.
            Using response As System.Net.HttpWebResponse = req.GetResponse, sr As New System.IO.StreamReader(response.GetResponseStream)
                strReturn = sr.ReadToEnd
            End Using
        Catch
            WriteLog(Err.Description)
        End Try
        If strReturn = "" Then WriteLog("Error: No data returned")
        Return strReturn
    End Function
    ''' <summary>
    ''' Posts postdata as a UTF-8 form body with WebClient.UploadData and decodes the reply as
    ''' UTF-8. Any exception from the upload, including an HTTP error status that WebClient raises
    ''' as WebException, is logged and turned into an empty string. Callers test for that empty
    ''' string as the failure case.
    ''' </summary>
    Function Post2GALDETEC(ByVal sURL As String, ByVal postdata As String) As String
        ' Send information to the server and get a response
        Dim Encoding As System.Text.UTF8Encoding
        Encoding = New System.Text.UTF8Encoding
        Dim postByteArray() As Byte = Encoding.GetBytes(postdata)

        Dim client As System.Net.WebClient = New System.Net.WebClient
        client.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
        Dim resp As String = ""
        Try
            Dim ret_data As Byte() = client.UploadData(sURL, "POST", postByteArray)
            resp = Encoding.GetString(ret_data)
        Catch e As Exception
            WriteLog("Error: " & e.Message)
        End Try
        If resp = "" Then WriteLog("Error: No data returned")
        Return resp
    End Function
    ''' <summary>
    ''' Counterpart of ReadSettings: it copies the current control and field values back into
    ''' My.Settings and calls Save so they persist to the next run.
    ''' </summary>
    Private Sub WriteSettings()
        Dim mysets As My.MySettings
        mysets = My.Settings
        mysets.pass = pass.Text
        mysets.account_id = txtAccountID.Text
        mysets.chk_account_name = chk_account_name
        mysets.chk_account_id = chk_account_id
        mysets.logtoscreen = chk_logtoscreen.Checked
        mysets.sync_key = sync_key.Text
        mysets.Save()
        mysets = Nothing
    End Sub
    
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

    End Sub

    Private Sub NIcon_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NIcon.DoubleClick
        'When double-clicking the icon in the tray
        Me.Visible = True
        NIcon.Visible = False
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Quit_App()
    End Sub

    Private Sub mnuShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShow.Click
        Me.Visible = True
        NIcon.Visible = False
    End Sub
    ''' <summary>
    ''' blnCloseNow is set before Close, so it is already True while the closing events run. End
    ''' then stops the whole process, so nothing after Close runs and any running sync_thread ends
    ''' with it.
    ''' </summary>
    Sub Quit_App()
        blnCloseNow = True
        Me.Close()
        End
    End Sub

    Private Sub btnQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuit.Click
        ' The tray icon is disposed before the process ends so that it is removed from the
        ' notification area.
        NIcon.Dispose()
        Quit_App()
    End Sub

    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'Allow tracelog to stop
        SyncLogWriter = Nothing
    End Sub

    ''' <summary>
    ''' Minimizing sends the window to the tray instead of the task bar; restoring it goes through
    ''' NIcon_DoubleClick or mnuShow.
    ''' </summary>
    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        'If the form is minimized hide it from the task bar
        'and show the system tray icon (Notify Icon).
        If Me.WindowState = FormWindowState.Minimized Then
            Me.Hide()
            NIcon.Visible = True
        End If

    End Sub

    Private Sub btnHide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHide.Click
        ' When clicking the button containing the "_" character in the form's window
        Me.Hide()
        NIcon.Visible = True
    End Sub
    ''' <summary>
    ''' Does nothing unless the account ID text matches one of the two listed IDs. For those, it
    ''' asks getdb for the upd_custom_cus query keyed by the customer's RefID and loads the reply as
    ''' an ADO recordset. It then writes each row's content_value into the custom field named by
    ''' that row's content_key.
    ''' </summary>
    Private Sub Update_Customer_Custom_Fields(ByRef cus As AcctPort.Customer)
        ' Temporary solution for updating custom fields for specific accounts
        ' This function runs at the end of the customer sync.  It has a list of qualifying customer IDs.
        ' Each customer that matches this tuple runs a query against the server DB and updates the client's custom fields
        If txtAccountID.Text = "42520597" Or txtAccountID.Text = "42520593" Then
            'get a list of field name / value pairs here...
            'Get one or more rows from the server database

            Dim sURL As String = web_server & "/ws2/synch/getdb.html"
            Dim sql As String = "upd_custom_cus"
            Dim postdata As String = "synckey=" & sync_key.Text & _
                                     "&qt=" & sql & _
                                     "&cid=" & cus.RefID
            WriteLog("Checking for custom field data")
            Dim sResp As String = Post2GALDETEC(sURL, postdata)

            ' Only replies that start with "Error" are rejected here. An empty reply goes on to
            ' the recordset parsing below, and any failure there is logged by the Catch.
            If Strings.Left(sResp, 5) = "Error" Then
                WriteLog(sResp)
                Exit Sub
            End If

            Dim sqlServerSyncRS As Object, oStream As Object

            Try
                WriteLog("Processing Query")
                oStream = CreateObject("ADODB.Stream")
                oStream.Open()
                oStream.WriteText(sResp)
                oStream.Position = 0

                sqlServerSyncRS = CreateObject("ADODB.Recordset")
                sqlServerSyncRS.Open(oStream)

                oStream.Close()
                oStream = Nothing

                WriteLog(sqlServerSyncRS.RecordCount & " Records Returned")
                Dim next_cf_name As String
                Dim next_cf_value As String

                While Not sqlServerSyncRS.EOF
                    next_cf_name = sqlServerSyncRS("content_key").Value
                    next_cf_value = sqlServerSyncRS("content_value").Value
                    ' Empty values are skipped, so an empty server value leaves the client's
                    ' existing field unchanged.
                    If next_cf_value <> "" Then
                        If cus.UpdateCustomField(next_cf_name, next_cf_value) Then
                            WriteLog("Updated custom field: " & next_cf_name)
                        Else
                            WriteLog("Error updating custom field: " & cus.LastError)
                        End If
                    End If
                    ' MoveNext must run on every pass, including skipped rows, or the EOF test
                    ' would never become True.
                    sqlServerSyncRS.MoveNext()
                End While

                sqlServerSyncRS.Close()
                sqlServerSyncRS = Nothing

            Catch ex As Exception
                ' this is more of an investigate if it pops up type error, so we won't worry too much about appearance
                WriteLog("Error updating custom field data - " & ex.Message)
            End Try

        End If

    End Sub
    Private Sub Update_Accounts()
        ' ReDim resets the shared arrActUPD buffer to 3 by 1 (indexes 0–2 and 0) before
        ' QBAP_Update works on the "act" type. The class, payment method, term and tax routines
        ' below repeat this pattern with their own buffer and type code.
        ReDim arrActUPD(2, 0)
        QBAP_Update("act")
    End Sub
    Private Sub Update_Classes()
        ReDim arrClsUPD(2, 0)
        QBAP_Update("cls")
    End Sub
    Private Sub Update_PayMethods()
        ReDim arrPmdUPD(2, 0)
        QBAP_Update("pmd")
    End Sub
    Private Sub Update_PayTerms()
        ReDim arrTrmUPD(2, 0)
        QBAP_Update("trm")
    End Sub
    Private Sub Update_TaxCodes()
        ReDim arrTaxUPD(2, 0)
        QBAP_Update("tax")
    End Sub
    ''' <summary>
    ''' Decides whether a sync may continue, given the last sync date. Gaps over 500 days pass
    ''' without asking, gaps of 361–500 days ask while blnWarnFullyear is set, and shorter gaps
    ''' pass. For example, a 400-day gap with the warning on shows the dialog: OK clears the flag so
    ''' later calls do not ask again, and Cancel logs the abort and returns False.
    ''' </summary>
    Private Function check_fullyear_ok(ByVal last_sync As Date) As Boolean
        If DateDiff(DateInterval.Day, last_sync, Now) > 500 Then
            Return True
        ElseIf DateDiff(DateInterval.Day, last_sync, Now) > 360 And blnWarnFullyear Then
            If MsgBox("According to the last sync date, you are about to send a full year of data to the AccountPort server.  If this is your first time running this program, this is a normal one-time procedure.  Be patient, as it will take some time to run.", MsgBoxStyle.OkCancel) = vbOK Then
                blnWarnFullyear = False
                Return True
            Else
                WriteLog("Update cancelled by user.  Aborting...")
                Return False
            End If
        Else
            Return True
        End If
    End Function
    Private Sub ThreadTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ThreadTimer.Tick
        ' Only the Stopped state re-enables the buttons and turns the timer off. Any other state,
        ' such as Running or WaitSleepJoin, keeps them disabled, so each 300 ms tick rechecks the
        ' thread.
        If sync_thread.ThreadState = System.Threading.ThreadState.Stopped Then
            lblStatus.Text = sync_thread.ThreadState.ToString
            ThreadTimer.Enabled = False
            Me.btnSync.Enabled = True
            Me.Button6.Enabled = True
            Me.btnQuit.Enabled = True
            Me.btnSyncReset.Enabled = True
            lblStatus2.Text = ""
        Else
            lblStatus.Text = sync_thread.ThreadState.ToString
            Me.btnSync.Enabled = False
            Me.Button6.Enabled = False
            Me.btnQuit.Enabled = False
            Me.btnSyncReset.Enabled = False
        End If
    End Sub
    Private Sub SetThreadTimer()
        ' A 300 ms poll interval sets how quickly the buttons come back after the thread finishes.
        ThreadTimer.Interval = 300
        ThreadTimer.Enabled = True
    End Sub
    Private Sub Start_Update_Customers_42520597()
        ' Each single-step starter is skipped while blnAbort1 is set. It overwrites sync_thread
        ' without waiting for an earlier thread, so ThreadTimer then watches only the newest one.
        If Not blnAbort1 Then
            sync_thread = New System.Threading.Thread(AddressOf Update_Customers_42520597)
            sync_thread.Start()
            SetThreadTimer()
        End If
    End Sub
    Private Sub Start_Update_Customers()
        If Not blnAbort1 Then
            sync_thread = New System.Threading.Thread(AddressOf Update_Customers)
            sync_thread.Start()
            SetThreadTimer()
        End If
    End Sub
    Private Sub Start_Update_Accounts()
        If Not blnAbort1 Then
            sync_thread = New System.Threading.Thread(AddressOf Update_Accounts)
            sync_thread.Start()
            SetThreadTimer()
        End If
    End Sub

    Private Sub Start_Update_Employees()
        If Not blnAbort1 Then
            sync_thread = New System.Threading.Thread(AddressOf Update_Employees)
            sync_thread.Start()
            SetThreadTimer()
        End If
    End Sub
    Private Sub Start_Update_Vendors()
        If Not blnAbort1 Then
            sync_thread = New System.Threading.Thread(AddressOf Update_Vendors)
            sync_thread.Start()
            SetThreadTimer()
        End If
    End Sub
    Private Sub Start_Update_Items()
        If Not blnAbort1 Then
            sync_thread = New System.Threading.Thread(AddressOf Update_Items)
            sync_thread.Start()
            SetThreadTimer()
        End If
    End Sub
    Private Sub Start_Update_Classes()
        If Not blnAbort1 Then
            sync_thread = New System.Threading.Thread(AddressOf Update_Classes)
            sync_thread.Start()
            SetThreadTimer()
        End If
    End Sub
    Private Sub Start_Update_PayMethods()
        If Not blnAbort1 Then
            sync_thread = New System.Threading.Thread(AddressOf Update_PayMethods)
            sync_thread.Start()
            SetThreadTimer()
        End If
    End Sub
    Private Sub Start_Update_PayTerms()
        If Not blnAbort1 Then
            sync_thread = New System.Threading.Thread(AddressOf Update_PayTerms)
            sync_thread.Start()
            SetThreadTimer()
        End If
    End Sub
    Private Sub Start_Update_TaxCodes()
        If Not blnAbort1 Then
            sync_thread = New System.Threading.Thread(AddressOf Update_TaxCodes)
            sync_thread.Start()
            SetThreadTimer()
        End If
    End Sub
    Private Sub Start_Update_TimeTracking()
        If Not blnAbort1 Then
            sync_thread = New System.Threading.Thread(AddressOf Update_TimeTracking)
            sync_thread.Start()
            SetThreadTimer()
        End If
    End Sub
    Private Sub Start_Update_Invoices()
        If Not blnAbort1 Then
            sync_thread = New System.Threading.Thread(AddressOf Update_Invoices)
            sync_thread.Start()
            SetThreadTimer()
        End If
    End Sub
    Private Sub Start_Update_Payments()
        If Not blnAbort1 Then
            sync_thread = New System.Threading.Thread(AddressOf Update_Payments)
            sync_thread.Start()
            SetThreadTimer()
        End If
    End Sub
    Private Sub Start_Update_CreditMemos()
        If Not blnAbort1 Then
            sync_thread = New System.Threading.Thread(AddressOf Update_CreditMemos)
            sync_thread.Start()
            SetThreadTimer()
        End If
    End Sub
    ''' <summary>
    ''' Unlike the single-step starters, this one does not check blnAbort1 before starting the
    ''' thread.
    ''' </summary>
    Private Sub Start_Update_all(ByVal SupressWarnings As Boolean)
        'GUI version of update_all
        sync_thread = New System.Threading.Thread(AddressOf Update_All)
        sync_thread.Start()
        SetThreadTimer()
    End Sub
    ''' <summary>
    ''' Runs on sync_thread and calls the steps one after another in this order, so each step
    ''' finishes before the next begins. Reference lists such as accounts, customers and items are
    ''' sent before invoices, receipts, payments, credit memos and checks, and the balance update
    ''' comes last.
    ''' </summary>
    Private Sub Update_All()
        'Do everything.  Designed to be ran without iteraction
        Update_Accounts()
        Update_Customers()
        Update_Employees()
        Update_Vendors()
        Update_Items()
        Update_Classes()
        Update_PayMethods()
        Update_PayTerms()
        Update_TaxCodes()
        Update_Invoices()
        ' Sales receipts are sent through QBAP_Update directly with "sal". Update_Payments
        ' below handles customer payments.
        QBAP_Update("sal") 'Sales Receipts
        Update_Payments() 'Customer Payments
        Update_CreditMemos()
        ' Checks and the balance update follow all the customer transaction steps, just before the
        ' UI is refreshed.
        Update_Checks()
        Sync_Bal_Update()
        ' This runs on sync_thread; the controls belong to the UI thread.
        Me.Invoke(New MethodInvoker(Sub()
                                        btnQuit.Enabled = True
                                        ClearBars()
                                        ' A next run time is shown only when scheduled sync is
                                        ' turned on.
                                        If chkEnableSync.Checked Then
                                            ' The next run is now plus My.Settings.syncevery
                                            ' hours; for example, syncevery 4 at 13:00 gives
                                            ' 17:00.
                                            NextSyncTime = DateAdd(DateInterval.Hour, My.Settings.syncevery, Now)
                                            lblNextTime.Text = NextSyncTime.ToShortDateString & " " & NextSyncTime.ToShortTimeString
                                            lblNextSyncAt.Visible = True
                                            lblNextTime.Visible = True
                                        End If
                                    End Sub))
    End Sub
    ''' <summary>
    ''' The connection check comes first, so when it fails the user sees the message and no buttons
    ''' are disabled. On success, QBCS is built with the QBXMLV version, and Check_Params must also
    ''' pass before the run starts.
    ''' </summary>
    Private Sub SyncData()
        If CheckQuickBooksConnection() = True Then
            QBCS = "ApplicationName='QuadeTo' QBXMLVersion='" & QBXMLV & "'"
        Else
            MsgBox("Unable to connect to QuickBooks.  Make sure QuickBooks is running.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        If Check_Params() = True Then
            ' The buttons are disabled here right away instead of waiting for the first timer
            ' tick. ThreadTimer re-enables them once sync_thread reaches Stopped.
            Me.btnSync.Enabled = False
            Me.Button6.Enabled = False
            Me.btnQuit.Enabled = False
            Me.btnSyncReset.Enabled = False
            Start_Update_all(True)
        End If
    End Sub
End Class
End Namespace
