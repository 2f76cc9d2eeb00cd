' Asks for a sync key and checks it through Form1.Test_Login. On success, the key goes into Form1
' and the saved settings and the form disposes itself. On failure, an error chosen from
' Form1.auth_message is shown. Controls stay disabled while a check runs, and Cancel quits the
' whole application.
Namespace AcctPortSrv
Public Class frmAccountAuth

    Private Sub frmAccountAuth_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblError.Text = ""
        ' Prefills the box with Form1's current key, so a terminal that already has one need not
        ' retype it.
        txtSyncKey.Text = Form1.sync_key.Text
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Form1.Quit_App()

    End Sub

    Private Sub DoAuthCheck()

        txtSyncKey.Enabled = False
        btnLogin.Enabled = False
        btnCancel.Enabled = False
        lblError.ForeColor = Color.DarkBlue
        lblError.Text = "One Moment.."
        ' Forces a repaint now, because the check below runs on the UI thread and would otherwise
        ' hide this message until it ends.
        Me.Refresh()

        'Logon to the portal and see are we authenticated?

        If Form1.Test_Login(Me.txtSyncKey.Text, True) = True Then

            Form1.sync_key.Text = txtSyncKey.Text      'In case this is a new syncing terminal

            Form1.Authenticated = True
            lblError.ForeColor = Color.Green
            lblError.Text = "Authenticated"
            Me.Refresh()

            With My.Settings
                .sync_key = Me.txtSyncKey.Text
                .Save()
            End With

            ' Holds the green text on screen for two seconds before the form is disposed.
            System.Threading.Thread.Sleep(2000)

            Me.Dispose()

        Else
            lblError.ForeColor = Color.Red

            ' Matches by substring. Text containing "suspend" gets a fixed message, text
            ' containing "communic" is shown as is, and anything else counts as a bad key.
            If InStr(Form1.auth_message, "suspend") > 0 Then
                lblError.Text = "Account suspended due to unpaid subscription."
            ElseIf InStr(Form1.auth_message, "communic") > 0 Then
                lblError.Text = Form1.auth_message
            Else
                lblError.Text = "Sync key is not valid."
            End If
            Me.txtSyncKey.Focus()

        End If

        Me.Refresh()

        txtSyncKey.Enabled = True
        btnLogin.Enabled = True
        btnCancel.Enabled = True


    End Sub

    Private Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogin.Click

        Call DoAuthCheck()

    End Sub


    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

        System.Diagnostics.Process.Start("http://www.portal.example/account-locator.html")

    End Sub

    Private Sub txtSyncKey_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSyncKey.KeyPress

        ' Character code 13 is Enter, so pressing Enter runs the same check as Login.
        If Asc(e.KeyChar) = 13 Then
            Call DoAuthCheck()
        End If
    End Sub


End Class
End Namespace
