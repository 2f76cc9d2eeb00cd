' The Windows Forms program's main window once started: the portal heartbeat, the log and the tray.
Imports System.Reflection

''' <summary>
''' Each test resets the shared state, marks the portal account active where the window must sign
''' in, then drives a Form1 started on a fresh UI thread and asserts on its controls. The heartbeat
''' test calls the private MotherShipPing through reflection, so it can change the portal's answers
''' between pings. The other tests press buttons with PerformClick and, where work runs in the
''' background, pump messages until it ends or a time limit passes.
''' </summary>
Public Class MainWindowTests

    ''' <summary>
    ''' A failed sign-in stops the test here instead of in a later, less clear assertion.
    ''' </summary>
    Private Shared Function StartedForm1() As Form1
        Dim f As Form1 = StartForm1()
        Assert.True(f.Authenticated)
        Return f
    End Function

    <Fact>
    Public Sub HeartbeatShowsConnectionAndServiceMessage()
        Reset()
        PortalAccount().Active = True
        OnUiThread(Sub()
                       Dim f As Form1 = StartedForm1()
                       Dim acct As Object = PortalAccount()
                       ' The method is private, so it is found once with NonPublic and Instance
                       ' and then called on demand rather than on the form's own schedule.
                       Dim ping As MethodInfo = GetType(Form1).GetMethod("MotherShipPing", BindingFlags.NonPublic Or BindingFlags.Instance)

                       Portal.Service.Message = "Maintenance tonight at 10 PM"
                       ping.Invoke(f, Nothing)
                       Assert.Equal("Connected", f.lblConnectionStatus.Text)
                       Assert.Equal("Maintenance tonight at 10 PM", f.txtServiceMessage.Text)
                       ' The ping also reports this build's assembly version, which the portal
                       ' records on the account.
                       Assert.Equal(GetType(Form1).Assembly.GetName().Version.ToString, PortalAccount().CheckinVersion)

                       ' The portal no longer knows the key: result_code 1.
                       acct.SyncKey = "SK-REVOKED"
                       ' The same form now pings with a key the portal no longer holds, and the
                       ' label must turn red as well as change its text.
                       ping.Invoke(f, Nothing)
                       Assert.Equal("Not Connected", f.lblConnectionStatus.Text)
                       Assert.Equal(Color.Red, f.lblConnectionStatus.ForeColor)

                       ' An error page instead of JSON.
                       acct.SyncKey = SyncKey
                       ' Pinging once more with the key restored proves the label recovers, so the
                       ' next failure comes only from the error page.
                       ping.Invoke(f, Nothing)
                       Assert.Equal("Connected", f.lblConnectionStatus.Text)
                       ' The ping gets HTML where it expects JSON; Invoke would throw if an
                       ' exception escaped, so the status must fall back quietly.
                       Portal.Replies("/ws2/synch/syncCheckin.html") = "<html><body>502 Bad Gateway</body></html>"
                       ping.Invoke(f, Nothing)
                       Assert.Equal("Not Connected", f.lblConnectionStatus.Text)
                   End Sub)
    End Sub

    <Fact>
    Public Sub LogGoesToScreenAndFile()
        Reset()
        PortalAccount().Active = True
        OnUiThread(Sub()
                       Dim f As Form1 = StartedForm1()
                       ' Form1's log folder and LogWriter's daily file name, written the way they build them.
                       Dim logFile As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) &
                                               "\QuadeTo Sync" & "\" & Today.ToString("yyyyMMdd") & "_sync_log.log"

                       ' On screen the text follows one space; in the file it follows "]: ".
                       f.WriteLog("First line from the test")
                       Assert.EndsWith(" First line from the test", f.ListBox1.Items(0).ToString)
                       f.btnLog.PerformClick()
                       Assert.True(f.ListBox1.Visible)

                       ' Screen logging off empties the list; the file still gets every line.
                       f.chk_logtoscreen.Checked = False
                       f.WriteLog("Second line from the test")
                       ' Unchecking chk_logtoscreen must clear the line already listed and keep
                       ' the new one off the list.
                       Assert.Equal(0, f.ListBox1.Items.Count)
                       ' ReadAllLines throws if the day's file was never created.
                       Dim lines As String() = File.ReadAllLines(logFile)
                       Assert.Contains(lines, Function(l) l.EndsWith("]: First line from the test"))
                       Assert.Contains(lines, Function(l) l.EndsWith("]: Second line from the test"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub TestKeyButtonReportsTheResult()
        Reset()
        PortalAccount().Active = True
        OnUiThread(Sub()
                       Dim f As Form1 = StartedForm1()
                       f.tab1.SelectedTab = f.pgMain
                       f.ListBox1.Items.Clear()
                       ' The answer is armed before the click, because the result comes in a
                       ' message box whose own loop would otherwise block.
                       AnswerMessageBox("OK")
                       f.Button4.PerformClick()
                       ' A second click while the first test still runs.
                       f.Button4.PerformClick()
                       ' Pumping lets bw1's completion run on this thread; the 20 second limit
                       ' keeps a stuck worker from hanging the test.
                       Dim until As Date = Now.AddSeconds(20)
                       Do
                           Pump(100)
                       Loop While f.bw1.IsBusy AndAlso Now < until
                       Assert.False(f.bw1.IsBusy)
                       ' The second click is tested only by not raising an error out of
                       ' PerformClick.
                       Assert.Contains(f.ListBox1.Items.Cast(Of String), Function(l) l.EndsWith(" Authentication test successful"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub UpdateDownloadFailureIsShownAndASecondClickIsIgnored()
        Reset()
        Form1.InstallerFile = "SyncSetup.msi"
        OnUiThread(Sub()
                       Dim d As New frmUpdateAvailable
                       d.Show()
                       ' Label1_Click is private, so it is called with the sender and arguments a
                       ' click would pass; the second call comes before the first download has
                       ' failed.
                       Dim click As MethodInfo = GetType(frmUpdateAvailable).GetMethod("Label1_Click", BindingFlags.NonPublic Or BindingFlags.Instance)
                       ' The update host cannot be reached from here.
                       click.Invoke(d, {d.Label1, EventArgs.Empty})
                       click.Invoke(d, {d.Label1, EventArgs.Empty})
                       ' Label2 stays empty until the download ends.
                       Dim until As Date = Now.AddSeconds(30)
                       Do
                           Pump(100)
                       Loop While d.Label2.Text = "" AndAlso Now < until
                       Assert.StartsWith("Download failed", d.Label2.Text)
                       Assert.False(d.Timer1.Enabled)
                   End Sub)
    End Sub

    <Fact>
    Public Sub HideToTrayAndRestore()
        Reset()
        PortalAccount().Active = True
        OnUiThread(Sub()
                       Dim f As Form1 = StartedForm1()
                       f.btnHide.PerformClick()
                       Assert.False(f.Visible)
                       Assert.True(f.NIcon.Visible)
                       f.mnuShow.PerformClick()
                       Assert.True(f.Visible)
                       Assert.False(f.NIcon.Visible)

                       ' Closing the window only hides it to the tray.
                       f.Close()
                       ' The close is cancelled, so the form survives hidden and the tray icon
                       ' stays.
                       Assert.False(f.IsDisposed)
                       Assert.False(f.Visible)
                       Assert.True(f.NIcon.Visible)
                   End Sub)
    End Sub

End Class
