' Lets the user enter a sync key, saves it through syncMain, and checks it on a worker thread with
' checkConnection.Test_Login. The result is sent back to the UI thread and shown as a green or red
' message. A valid key also starts a one-shot three-second timer that clears the message, then
' calls MotherShipPing and hides the left flyout.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading

Namespace LordeVo
Public Class flyoutContent

    Dim threadWorker1 As System.Threading.Thread
    Private WithEvents timer1 As New System.Windows.Threading.DispatcherTimer
    ''' <summary>
    ''' Kept in a field so setTestResult can pass itself to Dispatcher.Invoke.
    ''' </summary>
    Dim setTestResultDeleg As New setTestResultDelegate(AddressOf setTestResult)

    Private Delegate Sub setTestResultDelegate(loginResult As Boolean)

    Private Sub setTestResult(loginResult As Boolean)
        ' doAuthCheck runs on a worker thread, so this first pass fails CheckAccess and re-enters
        ' on the UI thread. Invoke blocks the worker until the update finishes.
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.Invoke(setTestResultDeleg, New Object() {loginResult})
        Else
            If loginResult = True Then
                ' timer1_Tick disables the timer on its first tick, so the message clears once,
                ' three seconds later.
                timer1.Interval = TimeSpan.FromSeconds(3)
                timer1.IsEnabled = True
                Dim WindowsMediaColor As Windows.Media.Color = windows.media.ColorConverter.ConvertFromString("#20c127")
                testResult.Foreground = New SolidColorBrush(WindowsMediaColor)
                testResult.Text = "Valid Key!"
                checkConnection.MotherShipPing()
                syncMain.mainWin.HideleftFlyout()
            Else
                Dim WindowsMediaColor As Windows.Media.Color = windows.media.ColorConverter.ConvertFromString("#f83232")
                testResult.Foreground = New SolidColorBrush(WindowsMediaColor)
                testResult.Text = "Invalid Key"
            End If
        End If

    End Sub


    Private Sub doAuthCheck()
        setTestResult(checkConnection.Test_Login(True, True))
    End Sub

    Private Sub cmdTestKey()
        testResult.Text = ""
        syncMain.sync_key = fldSyncKey.Text
        syncMain.cmdSaveKey()
        ' Keeps the login check off the UI thread. Each Enter press starts a new thread and
        ' overwrites this field.
        threadWorker1 = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf doAuthCheck))
        threadWorker1.Start()

    End Sub

    Private Sub flyoutContent_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Empty catches leave a field unchanged if reading syncMain fails.
        Try
            fldSyncKey.Text = syncMain.sync_key
        Catch ex As Exception

        End Try

        Try
            qbCompanyName.Text = syncMain.qbdCompanyName
            syncMain.WriteLog("qbdCompanyName set: " + syncMain.qbdCompanyName, False)
        Catch ex As Exception

        End Try


    End Sub

    Private Sub timer1_Tick(sender As Object, e As System.EventArgs) Handles timer1.Tick
        timer1.IsEnabled = False
        testResult.Text = ""
    End Sub

    Private Sub flyoutContent_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        qbCompanyName.Text = syncMain.qbdCompanyName
        ' The stored text "add key here" is shown as an empty field.
        If syncMain.sync_key = "add key here" Then
            fldSyncKey.Text = ""
        Else
            fldSyncKey.Text = syncMain.sync_key
        End If

        ' This handler also fires on hide, so the warning is set only when the flyout becomes
        ' visible.
        If Me.IsVisible = True Then
            If Not syncMain.Authenticated Then
                Dim WindowsMediaColor As Windows.Media.Color = windows.media.ColorConverter.ConvertFromString("#f83232")
                testResult.Foreground = New SolidColorBrush(WindowsMediaColor)
                testResult.Text = "Invalid Key"
            End If
        End If
    End Sub

    Private Sub fldSyncKey_KeyUp(sender As Object, e As KeyEventArgs) Handles fldSyncKey.KeyUp
        ' Enter is the only key that starts the check.
        If e.Key = Key.Enter Then
            Call cmdTestKey()
        End If
    End Sub
End Class
End Namespace
