' The Windows Forms program's main window once started: the portal heartbeat, the log and the tray.
Imports System.Reflection

Public Class MainWindowTests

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
                       Dim ping As MethodInfo = GetType(Form1).GetMethod("MotherShipPing", BindingFlags.NonPublic Or BindingFlags.Instance)

                       Portal.Service.Message = "Maintenance tonight at 10 PM"
                       ping.Invoke(f, Nothing)
                       Assert.Equal("Connected", f.lblConnectionStatus.Text)
                       Assert.Equal("Maintenance tonight at 10 PM", f.txtServiceMessage.Text)
                       Assert.Equal(GetType(Form1).Assembly.GetName().Version.ToString, PortalAccount().CheckinVersion)

                       ' The portal no longer knows the key: result_code 1.
                       PortalAccount().SyncKey = "SK-REVOKED"
                       ping.Invoke(f, Nothing)
                       Assert.Equal("Not Connected", f.lblConnectionStatus.Text)
                       Assert.Equal(Color.Red, f.lblConnectionStatus.ForeColor)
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

                       f.WriteLog("First line from the test")
                       Assert.EndsWith(" First line from the test", f.ListBox1.Items(0).ToString)
                       f.btnLog.PerformClick()
                       Assert.True(f.ListBox1.Visible)

                       ' Screen logging off empties the list; the file still gets every line.
                       f.chk_logtoscreen.Checked = False
                       f.WriteLog("Second line from the test")
                       Assert.Equal(0, f.ListBox1.Items.Count)
                       Dim lines As String() = File.ReadAllLines(logFile)
                       Assert.Contains(lines, Function(l) l.EndsWith("]: First line from the test"))
                       Assert.Contains(lines, Function(l) l.EndsWith("]: Second line from the test"))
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
                       Assert.False(f.IsDisposed)
                       Assert.False(f.Visible)
                       Assert.True(f.NIcon.Visible)
                   End Sub)
    End Sub

End Class
