' Handles the sync form's manual sync, auto-sync switch, log output, server login and feedback
' posts, and date and number formatting. A manual sync first checks service status and logs in
' with the sync key. It then either hands the whole run to SyncData or checks the
' accounting-application connection and calls one Start_Update routine, with the buttons disabled
' until it returns. Test_Login, Update_Feedback and Get_Account_Status post form-encoded fields to
' web_server through Post2GALDETEC. All status text goes through WriteLog, which hops to the UI
' thread when called from elsewhere and writes to the screen list, the status label and the log
' file.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Environment

Namespace AcctPortSrv
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs a sync of the type chosen in sync_combo. Login must succeed before anything else runs,
    ''' and each failure ends with a message box. The single-type path does nothing more if
    ''' Check_Params fails, so the buttons are left as they were.
    ''' </summary>
    Private Sub btnSync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSync.Click
        Call Check_Service_Status()
        If Test_Login(sync_key.Text) Then
            ' The all-types path goes straight to SyncData, which runs the connection check and
            ' Check_Params itself.
            If sync_combo.SelectedItem = "All Data Types" Then
                If txtAccountID.Text <> "42520597" Then 'skip before and after balance updates for account 42520597
                    ' blnDoSyncUpdate carries this choice to Sync_Bal_Update.
                    blnDoSyncUpdate = True
                Else
                    blnDoSyncUpdate = False
                End If
                ' This flag is False on the all-types path and True on the single-type path, so
                ' later code can tell which path started the run.
                blnSingleItemSync = False
                Call SyncData()
            ElseIf CheckQuickBooksConnection() = True Then 'refresh QBCS and CheckConnection
                ' QBCS is rebuilt from QBXMLV before any single-type routine runs, so those
                ' routines use the current version string.
                QBCS = "ApplicationName='QuadeTo' QBXMLVersion='" & QBXMLV & "'"
                If Check_Params() Then
                    ' With btnSync disabled, WriteLog also copies each message to lblStatus2 for
                    ' the length of the run.
                    btnSync.Enabled = False
                    Button6.Enabled = False
                    btnQuit.Enabled = False
                    btnSyncReset.Enabled = False
                    btnLog.Enabled = True
                    blnSingleItemSync = True
                    ' Each routine runs on this thread, and the buttons below are re-enabled only
                    ' after it returns.
                    Select Case sync_combo.SelectedItem.ToString()

                        Case "Accounts"
                            Call Start_Update_Accounts()

                        Case "Customers"

                            ' This choice uses account_id, while the balance-update checks in this
                            ' block read txtAccountID.Text.
                            Select Case account_id
                                Case "42520597"
                                    Call Start_Update_Customers_42520597()
                                Case Else
                                    Call Start_Update_Customers()
                            End Select


                        Case "Employees"
                            Call Start_Update_Employees()

                        Case "Vendors"
                            Call Start_Update_Vendors()

                        Case "Items"
                            Call Start_Update_Items()

                        Case "Classes"
                            Call Start_Update_Classes()

                        Case "Pay Methods"
                            Call Start_Update_PayMethods()

                        Case "Payment Terms"
                            Call Start_Update_PayTerms()

                        Case "Sales Tax Codes"
                            Call Start_Update_TaxCodes()

                        ' This case has no call, so choosing it only toggles the buttons and
                        ' starts timerClearBars.
                        Case "TimeTracking"

                        Case "Invoices"
                            Call Start_Update_Invoices()

                            If txtAccountID.Text <> "42520597" Then 'skip before and after balance updates for account 42520597
                                Call Sync_Bal_Update() 'After sync, reset new balance to blank and last 4 new invoices to blank
                            End If

                        Case "Payments"
                            Call Start_Update_Payments()

                            If txtAccountID.Text <> "42520597" Then 'skip before and after balance updates for account 42520597
                                Call Sync_Bal_Update() 'After sync, reset new balance to blank and last 4 new payments to blank
                            End If

                        Case "CreditMemos"
                            Call Start_Update_CreditMemos()

                            If txtAccountID.Text <> "42520597" Then 'skip before and after balance updates for account 42520597
                                Call Sync_Bal_Update() 'After sync, reset new balance to blank and last 4 new credits to blank
                            End If

                        Case "Checks"
                            Call Update_Checks()

                    End Select
                    ' The single-type path re-enables the buttons and starts timerClearBars.
                    ' btnLog is left enabled.
                    btnSync.Enabled = True
                    Button6.Enabled = True
                    btnQuit.Enabled = True
                    btnSyncReset.Enabled = True
                    timerClearBars.Enabled = True
                End If
            Else
                MsgBox("Unable to connect to QuickBooks.  Make sure QuickBooks is running.", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
        Else
            MsgBox("Authentication failed.  Check Sync Key.")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Writes one status message to up to three places. The UI-thread hop is done first, so the
    ''' label and list are only touched on the thread that owns them.
    ''' </summary>
    Sub WriteLog(ByVal strMessage As String)
        ' A sync thread logs through the UI thread, which owns the controls.
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of String)(AddressOf WriteLog), strMessage)
            Exit Sub
        End If
        ' lblStatus2 changes only while btnSync is disabled, that is, during a manual run or while
        ' auto-sync mode holds the controls.
        If btnSync.Enabled = False Then lblStatus2.Text = strMessage
        If logtoscreen = True Then
            ' Inserting at index 0 keeps the newest entry at the top of the list.
            ListBox1.Items.Insert(0, Now & " " & strMessage)
            ' Start-up and some sync steps run on the UI thread, so the form is repainted here or
            ' the list would not change until they end.
            Me.Refresh()
        End If
        ' The file write is separate from logtoscreen, so messages can go to the file even when
        ' the screen list is off.
        If enable_logging = True Then SyncLogWriter.WriteLog(appDataPath, strMessage)
    End Sub

    ''' <summary>
    ''' Sends the server one row per record from the UPD array that matches data_type, then reports
    ''' whether the reply begins with "0".
    ''' </summary>
    Private Function Update_Feedback(ByVal data_type As String) As Boolean
        Dim successful As Boolean = False
        Dim i As Integer
        Dim post_string As String = ""
        Dim result_string As String

        Dim post_URL As String = web_server & "/ws2/synch/update_feedback.html"
        Dim post_vars As String = "synckey=" & sync_key.Text & "&" & "dt=" & data_type

        ' A data_type that no case matches posts only synckey and dt.
        Select Case data_type
            Case "cus"
                ' The loop stops at UBound - 1, so the highest column is not posted and an array
                ' with UBound 0 posts nothing. Each entry becomes "&post_N=field0 | field1 | ...",
                ' e.g. "&post_0=a | b | c", URL-encoded.
                For i = 0 To UBound(arrCusUPD, 2) - 1
                    post_string = post_string & "&" & "post_" & CStr(i) & "=" & System.Net.WebUtility.UrlEncode(arrCusUPD(0, i) & " | " & arrCusUPD(1, i) & " | " & arrCusUPD(2, i) & " | " & arrCusUPD(3, i))
                Next
            Case "prj"
                For i = 0 To UBound(arrPrjUPD, 2) - 1
                    post_string = post_string & "&" & "post_" & CStr(i) & "=" & System.Net.WebUtility.UrlEncode(arrPrjUPD(0, i) & " | " & arrPrjUPD(1, i) & " | " & arrPrjUPD(2, i))
                Next
            Case "itm"
                For i = 0 To UBound(arrItmUPD, 2) - 1
                    post_string = post_string & "&" & "post_" & CStr(i) & "=" & System.Net.WebUtility.UrlEncode(arrItmUPD(0, i) & " | " & arrItmUPD(1, i) & " | " & arrItmUPD(2, i))
                Next
            Case "emp"
                For i = 0 To UBound(arrEmpUPD, 2) - 1
                    post_string = post_string & "&" & "post_" & CStr(i) & "=" & System.Net.WebUtility.UrlEncode(arrEmpUPD(0, i) & " | " & arrEmpUPD(1, i) & " | " & arrEmpUPD(2, i) & " | " & arrEmpUPD(3, i))
                Next
            Case "ven"
                For i = 0 To UBound(arrVenUPD, 2) - 1
                    post_string = post_string & "&" & "post_" & CStr(i) & "=" & System.Net.WebUtility.UrlEncode(arrVenUPD(0, i) & " | " & arrVenUPD(1, i) & " | " & arrVenUPD(2, i))
                Next
            Case "tim"
                For i = 0 To UBound(arrTimUPD, 2) - 1
                    post_string = post_string & "&" & "post_" & CStr(i) & "=" & System.Net.WebUtility.UrlEncode(arrTimUPD(0, i) & " | " & arrTimUPD(1, i) & " | " & arrTimUPD(2, i))
                Next
            Case "inv"
                For i = 0 To UBound(arrInvUPD, 2) - 1
                    post_string = post_string & "&" & "post_" & CStr(i) & "=" & System.Net.WebUtility.UrlEncode(arrInvUPD(0, i) & " | " & arrInvUPD(1, i) & " | " & arrInvUPD(2, i))
                Next
            Case "pay"
                For i = 0 To UBound(arrPayUPD, 2) - 1
                    post_string = post_string & "&" & "post_" & CStr(i) & "=" & System.Net.WebUtility.UrlEncode(arrPayUPD(0, i) & " | " & arrPayUPD(1, i) & " | " & arrPayUPD(2, i))
                Next
            Case "crd"
                For i = 0 To UBound(arrCrdUPD, 2) - 1
                    post_string = post_string & "&" & "post_" & CStr(i) & "=" & System.Net.WebUtility.UrlEncode(arrCrdUPD(0, i) & " | " & arrCrdUPD(1, i) & " | " & arrCrdUPD(2, i))
                Next
            Case "chk"
                For i = 0 To UBound(arrChkUPD, 2) - 1
                    post_string = post_string & "&" & "post_" & CStr(i) & "=" & System.Net.WebUtility.UrlEncode(arrChkUPD(0, i) & " | " & arrChkUPD(1, i) & " | " & arrChkUPD(2, i))
                Next
        End Select

        post_vars = post_vars & post_string


        WriteLog("Updating record status for type: " & data_type)

        result_string = Post2GALDETEC(post_URL, post_vars)

        ' An empty reply has no first character, so it counts as a failure, and the whole reply
        ' text is logged.
        If Strings.Left(result_string, 1) <> "0" Then
            WriteLog(result_string)
            successful = False
        Else
            WriteLog("Records updated successfully")
            successful = True
        End If

        Return successful

    End Function

    ''' <summary>
    ''' Checks credentials against authCheck.html and returns True only on result_code 0. It also
    ''' sets blnTestLogin and, on failure, auth_message for other code to read.
    ''' </summary>
    Function Test_Login(ByVal syncKey As String, Optional ByVal blnSupressMessages As Boolean = False) As Boolean
        WriteLog("Testing sync key")
        Dim AuthReply As jsonResult
        Dim post_URL As String = web_server & "/ws2/synch/authCheck.html"
        Dim post_vars, result_string As String

        ' With an empty sync key, the request sends an empty synckey plus the URL-encoded account
        ' ID and password instead.
        If syncKey <> "" Then '1. Use sync key
            post_vars = "synckey=" & syncKey
        Else '2. Use accountID and password
            post_vars = "synckey=" & "&" & "accountID=" & System.Net.WebUtility.UrlEncode(txtAccountID.Text) & "&" & "pass=" & System.Net.WebUtility.UrlEncode(pass.Text)
        End If

        result_string = Post2GALDETEC(post_URL, post_vars)

        Try
            AuthReply = JsonConvert.DeserializeObject(Of jsonResult)(result_string)
            ' Only codes 0 and 1 are handled here. Any other code falls through to the final
            ' Return False and leaves blnTestLogin and auth_message as they were.
            Select Case AuthReply.result_code
                Case 0
                    blnTestLogin = True
                    ' A key in the reply is saved to settings and shown in sync_key, so later
                    ' posts that read sync_key.Text use it.
                    If AuthReply.sync_key <> "" Then
                        My.Settings.sync_key = AuthReply.sync_key
                        My.Settings.Save()
                        sync_key.Text = AuthReply.sync_key
                    End If

                    WriteLog("Authentication test successful")
                    Return True
                Case 1
                    blnTestLogin = False
                    WriteLog(AuthReply.error_message)
                    auth_message = AuthReply.error_message
                    Return False
            End Select
        Catch ex As Exception
            blnTestLogin = False
            WriteLog("Auth Server Error: " & ex.Message)
            auth_message = "Auth Server Error: " & ex.Message
            Return False
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Shows the outcome of Test_Login in a message box.
    ''' </summary>
    Private Sub Auth_Check()
        If Test_Login(sync_key.Text) = True Then
            MsgBox("Authentication test successful")
        Else
            MsgBox("Authentication test failed")
        End If
    End Sub

    ''' <summary>
    ''' Requires both Account ID and password to be filled before a single-type sync or auto-sync
    ''' starts.
    ''' </summary>
    Private Function Check_Params() As Boolean
        Dim successful As Boolean

        If txtAccountID.Text = "" Or pass.Text = "" Then
            MsgBox("You must first supply a value for both Account ID and password.", MsgBoxStyle.Exclamation)
            blnEnableSync = False
            ' Unchecking the box raises chkEnableSync_CheckedChanged, which saves auto_sync as
            ' False, stops timerAutoSync and re-enables the controls.
            chkEnableSync.Checked = False
            tab1.SelectedIndex = 0
            successful = False
        Else
            successful = True
        End If

        Return successful
    End Function

    ''' <summary>
    ''' Locks the settings and manual-sync controls while auto-sync is on.
    ''' EnableControlsAfterAutoSync must list the same eleven controls, or one would stay disabled.
    ''' </summary>
    Private Sub DisableControlsDuringAutoSync()
        ComboXHours.Enabled = False
        txtSyncEvery.Enabled = False
        sync_combo.Enabled = False
        btnSync.Enabled = False
        combo_sync_reset.Enabled = False
        btnSyncReset.Enabled = False
        Button6.Enabled = False
        txtAccountID.Enabled = False
        pass.Enabled = False
        Button5.Enabled = False
        Button4.Enabled = False
    End Sub

    Private Sub EnableControlsAfterAutoSync()
        ComboXHours.Enabled = True
        txtSyncEvery.Enabled = True
        sync_combo.Enabled = True
        btnSync.Enabled = True
        combo_sync_reset.Enabled = True
        btnSyncReset.Enabled = True
        Button6.Enabled = True
        txtAccountID.Enabled = True
        pass.Enabled = True
        Button5.Enabled = True
        Button4.Enabled = True
    End Sub

    ''' <summary>
    ''' Turns auto-sync on or off and saves the choice to settings. Turning it on sets NextSyncTime,
    ''' locks the controls and starts timerAutoSync.
    ''' </summary>
    Private Sub chkEnableSync_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnableSync.CheckedChanged
        If chkEnableSync.Checked = True Then
            ' auto_sync is saved as True before the login and parameter checks. If either check
            ' fails, the checkbox is cleared, and the re-entered handler saves False again.
            My.Settings.auto_sync = True
            My.Settings.Save()
            ' Index 0 is selected before any check, so it stays selected even if auto-sync is
            ' refused.
            sync_combo.SelectedIndex = 0
            If Test_Login(sync_key.Text) Then
                If Check_Params() Then
                    If blnSupressAutoSyncNowDialog = False Then
                        If MsgBox("Do you want your first sync to run now?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then 'yes
                            ' Setting the next time one second ahead lets the first timer tick
                            ' after it start the sync.
                            NextSyncTime = DateAdd(DateInterval.Second, 1, Now) 'run in 1 second
                            lblNextTime.Text = NextSyncTime.ToString
                        Else 'no
                            ' syncevery counts hours. For example, a value of 2 sets the next sync
                            ' two hours from now.
                            NextSyncTime = DateAdd(DateInterval.Hour, My.Settings.syncevery, Now)
                            lblNextTime.Text = NextSyncTime.ToString
                        End If
                    Else
                        NextSyncTime = DateAdd(DateInterval.Hour, My.Settings.syncevery, Now)
                        lblNextTime.Text = NextSyncTime.ToString
                    End If
                    lblNextSyncAt.Visible = True
                    lblNextTime.Visible = True

                    'Disable other buttons and controls
                    DisableControlsDuringAutoSync()

                    ' The timer fires every 5000 ms, so a due sync starts within about five
                    ' seconds of NextSyncTime.
                    timerAutoSync.Interval = 5000
                    timerAutoSync.Enabled = True
                End If
            Else
                MsgBox("Authentication failed.  Check account ID and password.")
                ' Clearing the box re-enters this handler in its unchecked branch, which undoes
                ' the setting saved above.
                chkEnableSync.Checked = False
            End If
        Else
            My.Settings.auto_sync = False
            My.Settings.Save()
            ' Resetting this flag means the next time auto-sync is turned on, the user is asked
            ' about running now, unless something sets the flag again.
            blnSupressAutoSyncNowDialog = False
            timerAutoSync.Enabled = False
            EnableControlsAfterAutoSync()
            lblNextSyncAt.Visible = False
            lblNextTime.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Keeps sync_freq at 600 or more. For example, "450" or "abc" shows a warning and both the box
    ''' and sync_freq become "600", while "900" is taken as entered.
    ''' </summary>
    Private Sub txtSyncEvery_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSyncEvery.LostFocus
        If IsNumeric(txtSyncEvery.Text) Then
            If CInt(txtSyncEvery.Text) >= 600 Then
                sync_freq = txtSyncEvery.Text
            Else
                MsgBox("Interval must be at least 600 seconds(10 min)", MsgBoxStyle.Exclamation)
                txtSyncEvery.Text = "600"
                sync_freq = txtSyncEvery.Text
            End If
        Else
            MsgBox("Interval must be a numeric value of at least 600 seconds(10 min)", MsgBoxStyle.Exclamation)
            txtSyncEvery.Text = "600"
            sync_freq = txtSyncEvery.Text
        End If

    End Sub

    ''' <summary>
    ''' Returns the same "yyyy-mm-dd" text as QBDate.
    ''' </summary>
    Private Function MySQLDate(ByVal dateValue As Date) As String
        Return QBDate(dateValue)
    End Function

    ''' <summary>
    ''' Adds a two-digit hour and minute to QBDate's result. For example, 7 and 5 give " 07:05:00"
    ''' after the date.
    ''' </summary>
    Private Function MySQLDateTime(ByVal dateValue As Date) As String

        Dim strResult As String = QBDate(dateValue)

        If Hour(dateValue) < 10 Then
            strResult = strResult & " " & "0" & Hour(dateValue)
        Else
            strResult = strResult & " " & Hour(dateValue)
        End If

        strResult = strResult & ":"

        If Minute(dateValue) < 10 Then
            strResult = strResult & ("0") & Minute(dateValue)
        Else
            strResult = strResult & Minute(dateValue)
        End If

        ' Seconds are always written as 00, whatever the input holds.
        strResult = strResult & ":00"

        Return strResult

    End Function

    ''' <summary>
    ''' Builds "year-month-day" with the month and day padded to two digits, for example month 3
    ''' becomes "03".
    ''' </summary>
    Private Function QBDate(ByVal dateValue As Date) As String
        Dim d, m, y As String
        y = dateValue.Year
        m = dateValue.Month
        d = dateValue.Day

        ' m and d hold the numbers as strings, so a length of 1 means a value below 10.
        If Len(m) = 1 Then m = "0" & m
        If Len(d) = 1 Then d = "0" & d

        Return y & "-" & m & "-" & d
    End Function

    ''' <summary>
    ''' Builds "year-month-dayThour:minute:second" with every part after the year padded to two
    ''' digits, for example hour 9, minute 4 and second 0 give "09:04:00".
    ''' </summary>
    Private Function QBDateTime(ByVal dateValue As Date) As String
        Dim d, m, y, h, mi, s As String
        y = dateValue.Year
        m = dateValue.Month
        d = dateValue.Day
        h = dateValue.Hour
        mi = dateValue.Minute
        s = dateValue.Second

        If Len(m) = 1 Then m = "0" & m
        If Len(d) = 1 Then d = "0" & d
        If Len(h) = 1 Then h = "0" & h
        If Len(mi) = 1 Then mi = "0" & mi
        If Len(s) = 1 Then s = "0" & s

        Return y & "-" & m & "-" & d & "T" & h & ":" & mi & ":" & s
    End Function

    ''' <summary>
    ''' Pads a number to three digits by its text length: 7 gives "007" and 42 gives "042".
    ''' </summary>
    Private Function threedigit(ByVal intNum As Integer) As String
        Dim NumStr As String = CStr(intNum)
        Select Case Len(NumStr) - 1
            Case 0
                Return "00" & NumStr
            Case 1
                Return "0" & NumStr
            Case 2
                Return NumStr
        End Select
        ' Four or more digits match no case, so the result is an empty string.
        Return ""
    End Function

    Private Function StringToAscii(ByVal str As String) As Integer
        Dim a As Integer
        Dim s As Integer = ""
        Select Case Len(str)
            Case Is = 0

            Case Is = 1
                a = Asc(Mid(str, 1, 1))
                s = Strings.Left("000", 3 - Len(CStr(a))) & CStr(a)
            Case Else
                a = ""

                For i = 1 To Len(str)
                    a = CStr(a) & CStr(StringToAscii(Mid(str, i, 1)))
                Next

                s = a

        End Select
        Return s
    End Function

    ''' <summary>
    ''' Turns a run of three-digit character codes back into text, one Chr per group. For example,
    ''' "065066" gives "AB", and anything shorter than three characters gives "".
    ''' </summary>
    Private Function AsciiToString(ByVal str As String) As String
        Dim a As String = ""

        Select Case Len(str)
            Case Is < 3

            Case Is = 3
                a = Chr(CInt(str))
            Case Else
                Dim S As String = ""

                ' A trailing group of one or two digits reaches the Case Is < 3 branch and adds
                ' nothing, so "06506" gives "A".
                For i = 1 To Len(str) Step 3
                    S = S & AsciiToString(Mid(str, i, 3))
                Next

                a = S

        End Select
        Return a
    End Function

    ''' <summary>
    ''' Opens frmSuperUser modally after a successful login. lblSuperUser is updated from
    ''' super_user_name only once the dialog closes.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Call Check_Service_Status()
        If Test_Login(sync_key.Text) Then
            Dim f As New frmSuperUser
            f.ShowDialog()
            lblSuperUser.Text = super_user_name
        Else
            MsgBox("Authentication failed.  Check account ID and password.")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Asks the server for the account status for the current sync key and returns the reply text
    ''' unchanged.
    ''' </summary>
    Private Function Get_Account_Status() As String
        Dim post_url As String = web_server & "/ws2/synch/account_status.html"
        Dim post_vars As String = "synckey=" & sync_key.Text
        Dim account_status As String = Post2GALDETEC(post_url, post_vars)

        ' An empty reply becomes "0|", so callers always get text containing a "|" separator.
        If account_status = "" Then
            Return "0" & "|"
        Else
            Return account_status
        End If

    End Function

End Class
End Namespace
