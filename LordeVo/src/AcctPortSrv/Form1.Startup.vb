' Runs the startup sequence of the sync form and shows each step's progress and outcome on
' SplashScreen1. Startup_Checks reads settings, fills the sync-type lists, checks the accounting
' connection and the sync key, then checks service status and version, and pulls per-type
' last-sync dates from the web server. The methods share class-level fields such as
' setting_active, setting_version, server_message, Authenticated and the last_sync_* dates, so
' each value must be filled by an earlier step before a later one reads it. Any check that finds
' an inactive service, a closed account, a communication failure or an older version disposes
' NIcon and calls Quit_App.
Imports System.Environment
Imports Microsoft.Win32
Imports System.Globalization


Namespace AcctPortSrv
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'service settings settings flags

    'class level vars

    Private Sub Check_Service_Status()
        ' Splash updates are wrapped in Try with an empty Catch, so a failure to update the splash
        ' never stops the status check.
        Try
            SplashScreen1.SetLabel1("Checking Service...", 300)
        Catch ex1 As Exception

        End Try

        ' Get_Service_Settings fills setting_active, setting_version and server_message, which
        ' everything below reads. Startup_Checks also calls CheckNewVersion directly, right after
        ' this method returns.
        Get_Service_Settings()
        CheckNewVersion()
        Try
            SplashScreen1.SetProgressValue(8, ThreadDelay)
        Catch ex1 As Exception

        End Try

        ' The account is asked about only when the service reports itself active. An inactive
        ' service is handled further down instead.
        If setting_active Then
            Dim result_string As String
            result_string = Get_Account_Status()
            ' result: { 0 | 1 } | <message>
            If Leftstring(result_string, 1) = "0" Then
                ' display <message> and then quit
                Dim mArray As String()
                ' For "0|Account suspended", mArray(1) is "Account suspended". A message that
                ' itself contains "|" is shown only up to that next bar.
                mArray = Split(result_string, "|")
                MsgBox(mArray(1), MsgBoxStyle.Information, "QuadeTo.com Account Notice")
                ' NIcon is disposed before Quit_App here and in every other quitting branch of
                ' this file.
                NIcon.Dispose()
                Quit_App()
            End If
        End If


        ' The splash shows a green check and the service version when active, or a red label and
        ' an X, held for 2200, when not.
        If setting_active Then
            SplashScreen1.GreenCheckmark.Visible = True
            SplashScreen1.SetLabel2("Service: Ready | Version: " & setting_version, 0, ThreadDelay)
        Else

            SplashScreen1.GreenCheckmark.Visible = False
            SplashScreen1.Label2.ForeColor = Color.Red
            SplashScreen1.FailX.Visible = True
            SplashScreen1.SetLabel2("Service: Unavailable", 1, 2200)

        End If

        ' An inactive service always ends the app. The server's own message is preferred, and the
        ' generic notice is used only when server_message is empty. chkEnableSync is cleared
        ' before quitting.
        If Not setting_active Then
            ' Service not active
            If server_message = "" Then
                MsgBox("Service Temporarily Unavailable. Please try again later.", MsgBoxStyle.Information, "QuadeTo.com Service Notice")
            Else
                MsgBox(server_message, MsgBoxStyle.Information, "QuadeTo.com Service Notice")
            End If
            chkEnableSync.Checked = False
            NIcon.Dispose()
            Quit_App()
        End If


    End Sub


    Private Sub CheckNewVersion()

        WriteLog("Checking for Updates...")
        Try
            SplashScreen1.SetLabel1("Checking for Updates...", 300)
        Catch ex1 As Exception
        End Try

        ' setting_version must already be filled by Get_Service_Settings, so this check has to run
        ' after it. The versions are compared part by part (2.10 is newer than 2.9); a service that
        ' gave no version asks for no update.
        Dim required_version As Version = Nothing
        If Version.TryParse(setting_version, required_version) AndAlso New Version(Application.ProductVersion) < required_version Then
            msgNewVersion = "Version " & setting_version & " (released " & setting_version_date & ") of the QuadeTo.com sync software is now available.  This upgrade is required. Please apply the update in order to continue."
            ' ShowDialog blocks until the update form closes, and the app then quits whatever the
            ' user did on that form.
            frmUpdateAvailable.ShowDialog()

            NIcon.Dispose()
            Quit_App()
        Else
            WriteLog("Sync app is up to date!")
        End If

    End Sub

    ''' <summary>
    ''' The server reply is put into an Integer and then turned back into a String on return, so the
    ''' caller receives text such as "12".
    ''' </summary>
    Public Function getDataMonths() As String
        Dim strURL As String
        ' Builds the endpoint from web_server, and the sync key is sent as a form field in the
        ' POST body.
        strURL = web_server & "/ws2/synch/getDataMonths.html"

        Dim strBody As String
        strBody = "synckey=" & sync_key.Text

        Dim strResponse As String
        Dim strError As String

        Dim intMonths As Integer

        Try
            strResponse = Post2GALDETEC(strURL, strBody)
            ' The reply is converted implicitly. "24" becomes 24, while a non-numeric reply throws
            ' inside the Try and falls back to 12, as a connection error does.
            intMonths = strResponse
        Catch ex As Exception
            ' Most likely a connection error. Set Data Months to 12
            intMonths = 12
        End Try

        Return intMonths
    End Function

    Private Sub GetAllClientSettings()
        Dim strDateUnInitializedAsString As String = "01/01/1980 00:00:00 AM"
        Dim datDateUnInitializedAsDate As Date = CDate("01/01/1980 00:00:00 AM")


        Dim strURL As String
        Dim strBody As String
        Dim strResponse As String
        Dim strError As String
        Dim datFullDataSetMax As Date
        Dim xmlns As XNamespace

        SplashScreen1.SetLabel1("Getting Data Months Setting", ThreadDelay)
        ' The data-months value is fetched and stored in data_months before the per-type sync
        ' dates are requested.
        data_months = getDataMonths()
        SplashScreen1.SetProgressValue(40, ThreadDelay)

        If True Then
            SplashScreen1.SetLabel1("Fetching Sync Data", 300)

            strURL = web_server & "/ws2/synch/getAllClientSettings.html"
            strBody = "synckey=" & sync_key.Text
            ' Unlike the parsing below, this request is outside any Try, so an exception from it
            ' leaves the method and reaches the caller.
            strResponse = Post2GALDETEC(strURL, strBody)

            Dim dataSet As DataSet
            Dim dataTable As DataTable

            Try
                ' Json.NET reads a DataSet from an object whose properties are arrays of rows, for
                ' example {"data":[{"setting":"last_sync_act","settingDate":1700000000}]}. A parse
                ' error or a missing "data" table is logged, and every last_sync_* field keeps its
                ' earlier value.
                dataSet = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DataSet)(strResponse)
                dataTable = dataSet.Tables("data")
                If dataTable Is Nothing Then Throw New FormatException("The reply has no data table.")
            Catch ex As Exception
                WriteLog("Error parsing client sync settings: " & ex.Message)
                Return
            End Try

            Dim r As DataRow
            ' Each row is matched by its setting name, and names not listed are ignored. A
            ' repeated name overwrites the earlier value. The progress values are fixed per
            ' setting, so the bar moves in whatever order the rows arrive.
            For Each r In dataTable.Rows
                Dim strSetting As String = r("setting").ToString()

                If strSetting = "last_full_build" Then
                    SplashScreen1.SetLabel1("Getting Last Full Build Date", 1)
                    Try
                        ' The portal sends UTC unix seconds; they are kept as local time.
                        last_full_build = UnixToDateTime(r("settingDate"))
                    Catch ex As Exception
                        ' When the date cannot be converted, for example when settingDate is
                        ' missing or DBNull, the date falls back to three days before the local
                        ' time now. Every branch below uses the same fallback.
                        last_full_build = DateAdd(DateInterval.Day, -3, Now)
                    End Try
                    SplashScreen1.SetProgressValue(45, 1)

                ElseIf strSetting = "last_sync_act" Then
                    SplashScreen1.SetLabel1("Getting Last Sync: Accounts", 1)
                    Try
                        ' Same pattern as above, applied to the accounts date. Each branch below
                        ' differs only in its field, label and progress value.
                        last_sync_act = UnixToDateTime(r("settingDate"))
                    Catch ex As Exception
                        last_sync_act = DateAdd(DateInterval.Day, -3, Now)
                    End Try
                    SplashScreen1.SetProgressValue(50, 1)
                ElseIf strSetting = "last_sync_cus" Then
                    SplashScreen1.SetLabel1("Getting Last Sync: Customers", 1)
                    Try
                        last_sync_cus = UnixToDateTime(r("settingDate"))
                    Catch ex As Exception
                        last_sync_cus = DateAdd(DateInterval.Day, -3, Now)
                    End Try
                    SplashScreen1.SetProgressValue(55, 1)
                ElseIf strSetting = "last_sync_emp" Then
                    SplashScreen1.SetLabel1("Getting Last Sync: Employees", 1)
                    Try
                        last_sync_emp = UnixToDateTime(r("settingDate"))
                    Catch ex As Exception
                        last_sync_emp = DateAdd(DateInterval.Day, -3, Now)
                    End Try
                    SplashScreen1.SetProgressValue(60, 1)
                ElseIf strSetting = "last_sync_ven" Then
                    SplashScreen1.SetLabel1("Getting Last Sync: Vendors", 5)
                    Try
                        last_sync_ven = UnixToDateTime(r("settingDate"))
                    Catch ex As Exception
                        last_sync_ven = DateAdd(DateInterval.Day, -3, Now)
                    End Try
                    SplashScreen1.SetProgressValue(63, 5)
                ElseIf strSetting = "last_sync_itm" Then
                    SplashScreen1.SetLabel1("Getting Last Sync: Items", 5)
                    Try
                        last_sync_itm = UnixToDateTime(r("settingDate"))
                    Catch ex As Exception
                        last_sync_itm = DateAdd(DateInterval.Day, -3, Now)
                    End Try
                    SplashScreen1.SetProgressValue(67, 5)
                ElseIf strSetting = "last_sync_cls" Then
                    SplashScreen1.SetLabel1("Getting Last Sync: Classes", 5)
                    Try
                        last_sync_cls = UnixToDateTime(r("settingDate"))
                    Catch ex As Exception
                        last_sync_cls = DateAdd(DateInterval.Day, -3, Now)
                    End Try
                    SplashScreen1.SetProgressValue(72, 5)
                ElseIf strSetting = "last_sync_pmd" Then
                    SplashScreen1.SetLabel1("Getting Last Sync: Payment Methods", 5)
                    Try
                        last_sync_pmd = UnixToDateTime(r("settingDate"))
                    Catch ex As Exception
                        last_sync_pmd = DateAdd(DateInterval.Day, -3, Now)
                    End Try
                    SplashScreen1.SetProgressValue(76, 5)
                ElseIf strSetting = "last_sync_trm" Then
                    SplashScreen1.SetLabel1("Getting Last Sync: Terms", 5)
                    Try
                        last_sync_trm = UnixToDateTime(r("settingDate"))
                    Catch ex As Exception
                        last_sync_trm = DateAdd(DateInterval.Day, -3, Now)
                    End Try
                    SplashScreen1.SetProgressValue(80, 5)
                ElseIf strSetting = "last_sync_inv" Then
                    SplashScreen1.SetLabel1("Getting Last Sync: Invoices", 5)
                    Try
                        last_sync_inv = UnixToDateTime(r("settingDate"))
                    Catch ex As Exception
                        last_sync_inv = DateAdd(DateInterval.Day, -3, Now)
                    End Try
                    SplashScreen1.SetProgressValue(84, 5)
                ElseIf strSetting = "last_sync_sal" Then
                    SplashScreen1.SetLabel1("Getting Last Sync: Sales Receipts", 5)
                    Try
                        last_sync_sal = UnixToDateTime(r("settingDate"))
                    Catch ex As Exception
                        last_sync_sal = DateAdd(DateInterval.Day, -3, Now)
                    End Try
                    SplashScreen1.SetProgressValue(88, 5)
                ElseIf strSetting = "last_sync_pay" Then
                    SplashScreen1.SetLabel1("Getting Last Sync: Payments", 5)
                    Try
                        last_sync_pay = UnixToDateTime(r("settingDate"))
                    Catch ex As Exception
                        last_sync_pay = DateAdd(DateInterval.Day, -3, Now)
                    End Try
                    SplashScreen1.SetProgressValue(92, 5)
                ElseIf strSetting = "last_sync_crd" Then
                    SplashScreen1.SetLabel1("Getting Last Sync: Credits", 5)
                    Try
                        last_sync_crd = UnixToDateTime(r("settingDate"))
                    Catch ex As Exception
                        last_sync_crd = DateAdd(DateInterval.Day, -3, Now)
                    End Try
                    SplashScreen1.SetProgressValue(96, 5)
                ElseIf strSetting = "last_sync_tax" Then
                    SplashScreen1.SetLabel1("Getting Last Sync: Tax Codes", 5)
                    Try
                        last_sync_tax = UnixToDateTime(r("settingDate"))
                    Catch ex As Exception
                        last_sync_tax = DateAdd(DateInterval.Day, -3, Now)
                    End Try
                    ' The tax-code row is the one that sets progress to 100, so the bar reaches
                    ' 100 only if that row is present.
                    SplashScreen1.SetProgressValue(100, 5)
                End If

            Next

        End If

    End Sub

    Private Sub Startup_Checks()
        ' sets checks to be performed on app startup

        Dim sval As String
        ' These flags are reset before ReadSettings, so each startup begins with the full-year
        ' warning on and no abort pending.
        blnWarnFullyear = True
        blnAbort1 = False

        ReadSettings()

        ' populate combobox
        PopulateComboBoxes()

        blnCloseNow = False

        ' The connection check runs before authentication, and its result is read later through
        ' QBConnected to pick the opening tab.
        CheckQuickBooksConnection()

        ' check Sync Key
        ' check app server and validate AcctPortAuth.key
        AuthCheck()

        ' InStr returns 0 when "communic" is absent. Only failures that are not about
        ' communication open the account dialog. An auth_message such as "Unable to communicate"
        ' skips the dialog and quits below.
        If Not Authenticated And InStr(auth_message, "communic") = 0 Then

            ' step 4
            frmAccountAuth.ShowDialog()
            ' The splash is updated only if the dialog itself set Authenticated. Otherwise startup
            ' continues unauthenticated.
            If Authenticated Then
                SplashScreen1.FailCheck4.Visible = False
                SplashScreen1.GreenCheck4.Visible = True
                SplashScreen1.SetLabel4("Authentication Successful", 0, ThreadDelay)
                SplashScreen1.Refresh()
            End If

        End If

        If InStr(auth_message, "communic") > 0 Then
            MsgBox(auth_message)
            Quit_App()
        End If

        ' The service status check runs only after the authentication outcome is known, and it may
        ' end the app itself.
        Check_Service_Status()
        CheckNewVersion()

        If Authenticated Then
            ' The loop has no other exit, so startup cannot go on until QBFileCheck sets
            ' blnAccountCheckValid.
            While True
                QBFileCheck()
                If blnAccountCheckValid Then
                    Exit While
                End If
            End While

            MotherShipPing()

            ' replaced by timer
            pingTimer.Enabled = True
            ' Sync dates are loaded only for an authenticated session, after the first ping and
            ' after the ping timer has started.
            GetAllClientSettings()

            If QBConnected Then
                ' Opens the second tab when the connection check succeeded. Otherwise the first
                ' tab stays selected.
                tab1.SelectedIndex = 1
            End If

        End If

        ' update to offer auto_sync enabled by default
        If My.Settings.auto_sync = True Then
            ' blnSupressAutoSyncNowDialog is set before Checked changes, so it already holds its
            ' value when the checkbox change takes effect.
            blnSupressAutoSyncNowDialog = True
            chkEnableSync.Checked = True
        Else
            blnSupressAutoSyncNowDialog = False
            chkEnableSync.Checked = False
        End If

    End Sub

    Private Sub PopulateComboBoxes()

        ' sync_combo
        sync_combo.Items.Add("All Data Types")
        ' Item order gives the indexes, with index 0 always "All Data Types". sync_combo gets 15
        ' entries. Items are appended, so a second call would repeat them.
        sync_combo.Items.Add("Accounts")
        sync_combo.Items.Add("Customers")
        sync_combo.Items.Add("Employees")
        sync_combo.Items.Add("Vendors")
        sync_combo.Items.Add("Items")
        sync_combo.Items.Add("Classes")
        sync_combo.Items.Add("Pay Methods")
        sync_combo.Items.Add("Payment Terms")
        sync_combo.Items.Add("Sales Tax Codes")
        sync_combo.Items.Add("Invoices")
        sync_combo.Items.Add("Payments")
        sync_combo.Items.Add("CreditMemos")
        sync_combo.Items.Add("Credits")
        sync_combo.Items.Add("Checks")

        sync_combo.SelectedIndex = 0

        ' combo_sync_reset
        combo_sync_reset.Items.Add("All Data Types")
        ' The reset list has the same first 14 entries as sync_combo but no "Checks".
        combo_sync_reset.Items.Add("Accounts")
        combo_sync_reset.Items.Add("Customers")
        combo_sync_reset.Items.Add("Employees")
        combo_sync_reset.Items.Add("Vendors")
        combo_sync_reset.Items.Add("Items")
        combo_sync_reset.Items.Add("Classes")
        combo_sync_reset.Items.Add("Pay Methods")
        combo_sync_reset.Items.Add("Payment Terms")
        combo_sync_reset.Items.Add("Sales Tax Codes")
        combo_sync_reset.Items.Add("Invoices")
        combo_sync_reset.Items.Add("Payments")
        combo_sync_reset.Items.Add("CreditMemos")
        combo_sync_reset.Items.Add("Credits")

        combo_sync_reset.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Startup_Checks ignores this return value and reads Authenticated instead. Sync key and
    ''' account ID both empty stops at once. An empty key with an account ID filled in still goes to
    ''' Test_Login with the empty key.
    ''' </summary>
    Public Function AuthCheck() As Boolean

        SplashScreen1.SetLabel1("Checking Authentication...", 300)

        WriteLog("Testing sync key")

        If sync_key.Text = "" And txtAccountID.Text = "" Then
            Authenticated = False
            WriteLog("Authentication failed: Missing Sync Key.")

            ' A missing key is reported on Label2, while the Test_Login outcome is reported on
            ' Label4.
            SplashScreen1.SetLabel2("Failed: Missing Sync Key.", 1, 2000)
            Return False
        Else
            If Test_Login(sync_key.Text, True) Then
                ' store auth status
                Authenticated = True

                SplashScreen1.GreenCheck4.Visible = True
                SplashScreen1.SetLabel4("Authentication Successful", 0, ThreadDelay)
                Return True
            Else
                WriteLog("Authentication Failed")

                SplashScreen1.Label4.ForeColor = Color.Red
                SplashScreen1.FailCheck4.Visible = True
                SplashScreen1.SetLabel4("Authentication Failed", 1, 2000)

                Return False
            End If

        End If

    End Function

    Function isGoodDate(strDate) As Boolean

        ' some last_sync cases might be empty string
        If strDate = "12:00:00 AM" Then
            Return False
        End If

        Try
            ' Parses with the invariant culture in month-first, 12-hour form. "3/5/2024 4:07:09
            ' PM" and "03/05/2024 4:07:09 PM" return True, while "2024-03-05" throws and returns
            ' False.
            Dim d1 As Date = DateTime.ParseExact(strDate, "M/d/yyyy h:mm:ss tt", System.Globalization.DateTimeFormatInfo.InvariantInfo)
            ' A date of 12/31/9999 parses, but DateAdd then overflows, so the Catch returns False
            ' for it.
            d1 = DateAdd(DateInterval.Day, 1, d1)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function


End Class
End Namespace
