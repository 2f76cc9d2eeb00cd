' The Windows Forms program's start-up, as My.Application runs it: Form1_Load's checks against the
' portal and QuickBooks stand-ins, and the dialogs they bring up.
Public Class StartupTests

    ''' <summary>
    ''' Reads the company file whose path Reset put in QB_COMPANY_FILE; First throws if no account
    ''' has that full name, so a renamed account in company.xml fails the test here.
    ''' </summary>
    Private Shared Function CompanyListID(ByVal accountName As String) As String
        Return XDocument.Load(Environment.GetEnvironmentVariable("QB_COMPANY_FILE")).Root.<AccountRet>.
            First(Function(a) a.<FullName>.Value = accountName).<ListID>.Value
    End Function

    <Fact>
    Public Sub StartupReachesTheMainWindow()
        Reset()
        ' Reset reloads the portal with the account not active, so it is activated before the form
        ' signs in.
        PortalAccount().Active = True
        ' A watermark at midnight, as "Reinitialize All Data" and the reset dialog leave it.
        ' The program runs on a machine that keeps daylight saving time.
        Dim tz As String = Environment.GetEnvironmentVariable("TZ")
        Environment.SetEnvironmentVariable("TZ", "America/New_York")
        TimeZoneInfo.ClearCachedData()
        Try
            ' Built with the program's own conversion, so the value should come back as midnight
            ' on the same date.
            PortalAccount().Settings("last_sync_cus") = Module1.DateTimeToUnixTime(New Date(2026, 1, 1))
            ' A summer watermark: 2026-07-01 14:00 UTC.
            PortalAccount().Settings("last_sync_inv") = 1782914400
            OnUiThread(Sub()
                           Dim f As Form1 = StartForm1()
                           Assert.True(f.Visible)
                           Assert.True(f.Authenticated)
                           ' QBXMLV and the account fields below are Shared, so they are read from
                           ' the type, not from f.
                           Assert.Equal("13.0", Form1.QBXMLV)
                           ' Index 1 is where start-up moves once its checks pass;
                           ' StartupWithoutQuickBooksStaysOnSettings expects 0 when the company
                           ' file is missing.
                           Assert.Equal(1, f.tab1.SelectedIndex)
                           ' A new install binds itself to the company file's "Accounts Payable".
                           Assert.Equal("Accounts Payable", Form1.chk_account_name)
                           ' The bound id must match the ListID in the copied company file, not
                           ' only the name.
                           Assert.Equal(CompanyListID("Accounts Payable"), Form1.chk_account_id)
                           ' Last-sync dates and the heartbeat come from the portal.
                           Assert.Equal(New Date(2026, 1, 1), Form1.last_sync_cus)
                           ' 1782914400 is 14:00 UTC on 1 July, when New York keeps daylight time
                           ' at UTC−4, so 10:00 is expected; a conversion that ignored daylight
                           ' saving would give 09:00.
                           Assert.Equal(New Date(2026, 7, 1, 10, 0, 0), Form1.last_sync_inv)
                           ' The test sets no data months, so 12 is the value from the portal's
                           ' data file.
                           Assert.Equal(12, Form1.data_months)
                           Assert.Equal("Connected", f.lblConnectionStatus.Text)
                       End Sub)
        Finally
            ' Restored even on failure, since TZ is process-wide and would shift the dates of
            ' later tests.
            Environment.SetEnvironmentVariable("TZ", tz)
            TimeZoneInfo.ClearCachedData()
        End Try
    End Sub

    <Fact>
    Public Sub StartupWithoutQuickBooksStaysOnSettings()
        Reset()
        PortalAccount().Active = True
        ' The path is never created, so the company file cannot be reached while the portal still
        ' signs in.
        Environment.SetEnvironmentVariable("QB_COMPANY_FILE", Path.Combine(Path.GetTempPath(), "no-such-company.xml"))
        OnUiThread(Sub()
                       Dim f As Form1 = StartForm1()
                       Assert.True(f.Authenticated)
                       Assert.False(f.QBConnected)
                       ' Without the company file the form stays on tab 0 and binds no account.
                       Assert.Equal(0, f.tab1.SelectedIndex)
                       Assert.Equal("", Form1.chk_account_id)
                   End Sub)
    End Sub

    <Fact>
    Public Sub SyncIntervalNotInTheListStillStarts()
        Reset()
        PortalAccount().Active = True
        ' 24 is not among ComboXHours's entries, so the combo shows no selection while start-up
        ' still completes.
        Global.My.Settings.syncevery = 24
        OnUiThread(Sub()
                       Dim f As Form1 = StartForm1()
                       Assert.True(f.Authenticated)
                       Assert.Equal(-1, f.ComboXHours.SelectedIndex)
                   End Sub)
    End Sub

    <Fact>
    Public Sub WrongSyncKeyRefusedRightOneAccepted()
        Reset()
        PortalAccount().Active = True
        ' The wrong key in settings together with the error page from authCheck makes start-up
        ' open frmAccountAuth.
        Global.My.Settings.sync_key = "SK-WRONG"
        ' At start the sign-in service answers with an error page instead of JSON.
        Portal.Replies("/ws2/synch/authCheck.html") = "<html><body>502 Bad Gateway</body></html>"
        Dim refused As String = Nothing
        OnUiThread(Sub()
                       ' Armed before StartForm1, because the dialog is modal inside Form1_Load
                       ' and the timer fires inside its loop. Replies is cleared first so both
                       ' logins reach the real check: the wrong key still in the box is refused,
                       ' and the right key is accepted.
                       WhenShown(Of frmAccountAuth)(Sub(d)
                                                        Portal.Replies.Clear()
                                                        d.btnLogin.PerformClick()
                                                        refused = d.lblError.Text
                                                        d.txtSyncKey.Text = SyncKey
                                                        d.btnLogin.PerformClick()
                                                    End Sub)
                       Dim f As Form1 = StartForm1()
                       Assert.Equal("Sync key is not valid.", refused)
                       Assert.True(f.Authenticated)
                       Assert.True(f.Visible)
                       Assert.Equal(SyncKey, f.sync_key.Text)
                       ' The accepted key must reach both the text box and the saved settings.
                       Assert.Equal(SyncKey, Global.My.Settings.sync_key)
                   End Sub)
    End Sub

    <Fact>
    Public Sub CompanyFileMismatchRebindsOnSave()
        Reset()
        PortalAccount().Active = True
        ' Settings bound to another id and name make start-up open frmAccountCheck with its
        ' warning.
        Global.My.Settings.chk_account_id = "80000099-1600000000"
        Global.My.Settings.chk_account_name = "Old Bank"
        Dim warned As Boolean
        Dim accounts As List(Of String) = Nothing
        OnUiThread(Sub()
                       WhenShown(Of frmAccountCheck)(Sub(d)
                                                         ' A visible btnContinue is the warning being
                                                         ' recorded; clicking it goes on to the account list.
                                                         warned = d.btnContinue.Visible
                                                         d.btnContinue.PerformClick()
                                                         ' The accounts load on the dialog's timer; Save once they are there.
                                                         Dim tm As New Windows.Forms.Timer With {.Interval = 200}
                                                         AddHandler tm.Tick, Sub()
                                                                                 ' Fewer than two items means only the placeholder is
                                                                                 ' loaded yet, so the timer keeps waiting.
                                                                                 If d.Combo_account.Items.Count < 2 Then Return
                                                                                 tm.Stop()
                                                                                 accounts = d.Combo_account.Items.Cast(Of String).ToList
                                                                                 ' IndexOf gives -1 if "Checking" is missing, which
                                                                                 ' would leave nothing selected.
                                                                                 d.Combo_account.SelectedIndex = accounts.IndexOf("Checking")
                                                                                 d.Button1.PerformClick()
                                                                             End Sub
                                                         tm.Start()
                                                     End Sub)
                       Dim f As Form1 = StartForm1()
                       Assert.True(f.Visible)
                   End Sub)
        ' These run on the test thread after OnUiThread returns; the captured locals and Shared
        ' fields outlive the disposed forms.
        Assert.True(warned)
        Assert.Equal("-- Select an Account --", accounts(0))
        ' The accounts after the placeholder must already be in ordinal order, checked against a
        ' sorted copy.
        Assert.Equal(accounts.Skip(1).OrderBy(Function(a) a, StringComparer.Ordinal), accounts.Skip(1))
        Assert.Equal("Checking", Form1.chk_account_name)
        Assert.Equal(CompanyListID("Checking"), Form1.chk_account_id)
        ' The new binding must also be written to settings, not only to the Shared field.
        Assert.Equal(Form1.chk_account_id, Global.My.Settings.chk_account_id)
        Assert.True(Form1.blnAccountCheckValid)
        Assert.False(Form1.flag_account_check)
    End Sub

    <Fact>
    Public Sub InactiveAccountIsRefusedAtTheGate()
        Reset()
        ' App.exe runs as its own process through My.Application, with its own settings file; the
        ' portal account is still inactive after Reset, and the notice is found by window title.
        Using p As Process = StartProgram()
            Try
                Assert.True(WaitForWindow("QuadeTo.com Account Notice", 40000))
            Finally
                ' HasExited is checked first because Kill throws on a process that has already
                ' ended.
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub NewerServiceVersionShowsTheUpdateDialog()
        Reset()
        PortalAccount().Active = True
        ' This build is 2.5.0.0: 2.10 is newer, though "2.10" sorts before "2.5" as text.
        Portal.Service.Version = "2.10.0.0"
        Using p As Process = StartProgram()
            Try
                ' Forty seconds allows for mono's start-up and the sign-in that come before the
                ' version check.
                Assert.True(WaitForWindow("Software Update Available", 40000))
            Finally
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
    End Sub

End Class
