Namespace AcctPortSrv
''' <summary>
''' Start-up splash, shown by the application framework while Form1_Load works through the
''' start-up checks. Where the framework runs it on a thread of its own, every setter marshals to
''' that thread; each then waits the given delay on the caller's thread.
''' </summary>
Public NotInheritable Class SplashScreen1

    Private Sub SplashScreen1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The logo follows the stored account_id, as Form1's does.
        Select Case My.Settings.account_id
            Case "42520597"
                SplashLogo.BackgroundImage = My.Resources.SplashLogo42520597
            Case "42520627"
                SplashLogo.BackgroundImage = My.Resources.SplashLogo42520627
            Case "42521055"
                SplashLogo.BackgroundImage = My.Resources.Splashlogo42521055
            Case Else
                SplashLogo.BackgroundImage = My.Resources.SplashLogo
        End Select
    End Sub

    Private Sub RunOnSplash(ByVal action As Action)
        If Me.InvokeRequired Then
            Me.Invoke(action)
        Else
            action()
        End If
    End Sub

    ''' <summary>
    ''' Shows the status line with the check mark (state 0), the fail mark (1) or neither (2). Each
    ''' control is repainted at once: the caller's thread is busy until start-up ends.
    ''' </summary>
    Private Sub SetStatus(ByVal line As Label, ByVal text As String, ByVal ok As Label, ByVal fail As Label, ByVal state As Integer)
        line.Text = text
        ok.Visible = (state = 0)
        fail.Visible = (state = 1)
        line.Refresh()
        ok.Refresh()
        fail.Refresh()
    End Sub

    Public Sub SetLabel1(ByVal text As String, ByVal delay As Integer)
        RunOnSplash(Sub()
                        Label1.Text = text
                        Label1.Refresh()
                    End Sub)
        System.Threading.Thread.Sleep(delay)
    End Sub

    Public Sub SetLabel2(ByVal text As String, ByVal state As Integer, ByVal delay As Integer)
        RunOnSplash(Sub() SetStatus(Label2, text, GreenCheckmark, FailX, state))
        System.Threading.Thread.Sleep(delay)
    End Sub

    Public Sub SetLabel4(ByVal text As String, ByVal state As Integer, ByVal delay As Integer)
        RunOnSplash(Sub() SetStatus(Label4, text, GreenCheck4, FailCheck4, state))
        System.Threading.Thread.Sleep(delay)
    End Sub

    Public Sub SetProgressValue(ByVal value As Integer, ByVal delay As Integer)
        RunOnSplash(Sub()
                        ProgressBar1.Value = value
                        ProgressBar1.Refresh()
                    End Sub)
        System.Threading.Thread.Sleep(delay)
    End Sub

End Class
End Namespace
