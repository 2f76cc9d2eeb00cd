' Test harness for the Windows Forms program: the portal stand-in started in this process (HTTPS
' on loopback), a fresh copy of the QuickBooks stand-in's company file for each test, the registry
' keys Form1_Load reads, the program's own settings, and a new UI thread for each test so that the
' program's default form instances (Form1, SplashScreen1, the dialogs) are the test's own.
Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Harness
    Public Const SyncKey As String = "SK-42520593-7F3A9C"
    Public Const AccountId As String = "42520593"

    Private m_portal As PortalServer
    Private m_port As Integer

    Public ReadOnly Property BaseDir As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    ''' <summary>The portal stand-in, started once on a free port.</summary>
    Public ReadOnly Property Portal As PortalServer
        Get
            If m_portal Is Nothing Then
                Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
                l.Start()
                m_port = CType(l.LocalEndpoint, Net.IPEndPoint).Port
                l.Stop()
                m_portal = New PortalServer
                m_portal.Start(m_port, Path.Combine(BaseDir, "portal.xml"))
            End If
            Return m_portal
        End Get
    End Property

    ''' <summary>The program's server setting for the stand-in.</summary>
    Public ReadOnly Property Server As String
        Get
            Dim started As PortalServer = Portal
            Return "localhost:" & m_port
        End Get
    End Property

    ''' <summary>The account of SyncKey in the portal stand-in.</summary>
    Public Function PortalAccount() As Object
        Return Portal.Account(SyncKey)
    End Function

    ''' <summary>
    ''' Fresh state for a test: the portal's data file reloaded (the account not active), a new
    ''' company file, the registry keys, and the settings of an installed program that holds the
    ''' sync key and points at the stand-in but is not yet bound to a company file.
    ''' </summary>
    Public Sub Reset()
        Portal.Load(Path.Combine(BaseDir, "portal.xml"))
        Dim company As String = Path.Combine(Path.GetTempPath(), "app-tests-company-" & Process.GetCurrentProcess().Id & ".xml")
        File.Copy(Path.Combine(BaseDir, "company.xml"), company, True)
        Environment.SetEnvironmentVariable("QB_COMPANY_FILE", company)

        Dim k = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
        k.SetValue("ProductName", "Windows 7 Professional")
        k.SetValue("PathName", "C:\Windows")
        k.Close()
        k = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion")
        k.SetValue("CommonFilesDir", "C:\Program Files\Common Files")
        k.Close()

        With Global.My.Settings
            .CallUpgrade = False
            .server = Server
            .sync_key = SyncKey
            .account_id = AccountId
            .pass = ""
            .chk_account_id = ""
            .chk_account_name = ""
            .syncevery = 4
            .auto_sync = False
            .logtoscreen = True
        End With
        Form1.chk_account_id = ""
        Form1.chk_account_name = ""
        Form1.blnAccountCheckValid = False
        Form1.flag_account_check = False
        Form1.auth_message = ""
    End Sub

    ''' <summary>
    ''' Runs the test body on a new thread, where the program's default form instances are its
    ''' own, and disposes them afterwards.
    ''' </summary>
    Public Sub OnUiThread(ByVal body As Action)
        Dim err As ExceptionDispatchInfo = Nothing
        Dim t As New Thread(Sub()
                                WindowsFormsSynchronizationContext.AutoInstall = False
                                SynchronizationContext.SetSynchronizationContext(New UiThreadContext)
                                Try
                                    body()
                                Catch ex As Exception
                                    err = ExceptionDispatchInfo.Capture(ex)
                                Finally
                                    For Each f In Application.OpenForms.Cast(Of Form).ToList
                                        f.Dispose()
                                    Next
                                    Global.My.MyProject.Forms.Form1 = Nothing
                                    Global.My.MyProject.Forms.SplashScreen1 = Nothing
                                End Try
                            End Sub)
        ' The program runs under LANG=en_US.UTF-8; its dates are shown in that format.
        t.CurrentCulture = New Globalization.CultureInfo("en-US")
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
        ' A dialog left open (a job that no longer closes it) fails the test instead of hanging it.
        If Not t.Join(TimeSpan.FromMinutes(2)) Then Throw New TimeoutException("The program's window or dialog did not finish.")
        If err IsNot Nothing Then err.Throw()
    End Sub

    ''' <summary>
    ''' Posts to the test's UI thread, as the program's one UI thread has it. Mono's own context posts to
    ''' the thread that first made it, an earlier test's, so WebClient's events would never arrive.
    ''' </summary>
    Private Class UiThreadContext
        Inherits SynchronizationContext
        Private ReadOnly m_control As New Control

        Public Sub New()
            m_control.CreateControl()
        End Sub

        Public Overrides Sub Post(ByVal d As SendOrPostCallback, ByVal state As Object)
            m_control.BeginInvoke(d, state)
        End Sub

        Public Overrides Sub Send(ByVal d As SendOrPostCallback, ByVal state As Object)
            m_control.Invoke(d, state)
        End Sub
    End Class

    ''' <summary>
    ''' Shows the program's main form as My.Application does; its Load runs the start-up checks.
    ''' </summary>
    Public Function StartForm1() As Form1
        Dim f As Form1 = Global.My.MyProject.Forms.Form1
        f.Show()
        Pump(300)
        Return f
    End Function

    Public Sub Pump(ByVal ms As Integer)
        Dim until As Date = Now.AddMilliseconds(ms)
        While Now < until
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>
    ''' Answers a dialog: once a form of type T is shown on this thread, runs answer on it (from
    ''' a timer, so inside the dialog's own message loop).
    ''' </summary>
    Public Sub WhenShown(Of T As Form)(ByVal answer As Action(Of T))
        Dim tm As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler tm.Tick, Sub()
                                Dim d As T = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(x) x.Visible)
                                If d IsNot Nothing Then
                                    tm.Stop()
                                    answer(d)
                                End If
                            End Sub
        tm.Start()
    End Sub

    ''' <summary>Clicks the button of the next message box shown.</summary>
    Public Sub AnswerMessageBox(ByVal button As String)
        Dim tm As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler tm.Tick, Sub()
                                For Each d As Form In Application.OpenForms
                                    Dim b As Button = d.Controls.OfType(Of Button).FirstOrDefault(Function(x) x.Text.Replace("&", "") = button)
                                    If d.Visible AndAlso Not TypeOf d Is Form1 AndAlso b IsNot Nothing Then
                                        tm.Stop()
                                        b.PerformClick()
                                        Exit For
                                    End If
                                Next
                            End Sub
        tm.Start()
    End Sub

    ''' <summary>
    ''' Starts the program itself (mono App.exe, through My.Application) on the display, with its
    ''' own settings file written first; its data folder is a new temporary one.
    ''' </summary>
    Public Function StartProgram() As Process
        Dim exe As String = Path.Combine(BaseDir, "App.exe")
        Dim dataHome As String = Path.Combine(Path.GetTempPath(), "app-tests-" & Guid.NewGuid.ToString("N"))
        ' Mono keeps user settings in <data>/<company>/<exe>_Url_<SHA-1 of the exe's URL>/user.config.
        Dim hash As String = String.Concat(Security.Cryptography.SHA1.Create().ComputeHash(Text.Encoding.UTF8.GetBytes("file://" & exe)).Select(Function(b) b.ToString("x2")))
        Dim dir As String = Path.Combine(dataHome, "QuadeTo", "App.exe_Url_" & hash)
        Directory.CreateDirectory(dir)
        Dim values As New Dictionary(Of String, String) From {
            {"CallUpgrade", "False"}, {"server", Server}, {"sync_key", SyncKey}, {"account_id", AccountId},
            {"syncevery", "4"}, {"auto_sync", "False"}, {"logtoscreen", "True"}}
        Dim cfg = <configuration>
                      <configSections>
                          <sectionGroup name="userSettings" type="System.Configuration.UserSettingsGroup, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089">
                              <section name="My.MySettings" type="System.Configuration.ClientSettingsSection, System, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089" requirePermission="false"/>
                          </sectionGroup>
                      </configSections>
                      <userSettings>
                          <My.MySettings>
                              <%= From kv In values Select <setting name=<%= kv.Key %> serializeAs="String"><value><%= kv.Value %></value></setting> %>
                          </My.MySettings>
                      </userSettings>
                  </configuration>
        cfg.Save(Path.Combine(dir, "user.config"))

        Dim psi As New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False}
        psi.EnvironmentVariables("XDG_DATA_HOME") = dataHome
        Return Process.Start(psi)
    End Function

    ''' <summary>True once a window with this title is on the display (xwininfo), within the time.</summary>
    Public Function WaitForWindow(ByVal title As String, ByVal ms As Integer) As Boolean
        Dim until As Date = Now.AddMilliseconds(ms)
        While Now < until
            Dim p As New Process With {.StartInfo = New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True}}
            p.Start()
            Dim tree As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            If tree.Contains("""" & title & """") Then Return True
            Thread.Sleep(300)
        End While
        Return False
    End Function
End Module
