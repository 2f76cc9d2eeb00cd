Imports System.Net

Namespace AcctPortSrv
Public Class frmUpdateAvailable
    Private WithEvents WC As New WebClient
    Private AppDataFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    Private Manufacturer As String = My.Application.Info.CompanyName
    Private sProductName As String = My.Application.Info.ProductName
    Private dloadfolder As String = AppDataFolder + "\" + Manufacturer + "\" + sProductName + "\updates"
    ''' <summary>
    ''' dloadPath is built once, when the form is created, from Form1.InstallerFile. Timer1_Tick
    ''' builds it again before it launches the file.
    ''' </summary>
    Private dloadPath As String = dloadfolder + "\" + Form1.InstallerFile


    ''' <summary>
    ''' Starts the installer download. A leftover file from an earlier attempt is deleted first, so
    ''' each download writes a fresh copy at dloadPath.
    ''' </summary>
    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click
        ' A click while the download runs leaves it running.
        If WC.IsBusy Then Exit Sub
        If Not IO.Directory.Exists(dloadfolder) Then
            IO.Directory.CreateDirectory(dloadfolder)
        End If

        If IO.File.Exists(dloadPath) Then
            IO.File.Delete(dloadPath)
        End If
        ProgressBar1.Visible = True
        Label2.Text = ""
        Label2.Visible = True
        ' The file name is appended to the fixed base address, and the same name is used for the
        ' local file.
        Dim gotoURL As String = "https://www.sync-updates.example/downloads/" + Form1.InstallerFile
        WC.DownloadFileAsync(New Uri(gotoURL), dloadPath)

    End Sub
    Private Sub WC_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles WC.DownloadProgressChanged
        ' Both counts are converted from bytes to megabytes with one decimal; for example,
        ' 5,242,880 bytes received shows as "5.0 MB".
        Label2.Text = FormatNumber(e.BytesReceived / 1024 / 1024, 1) + " MB of " + FormatNumber(e.TotalBytesToReceive / 1024 / 1024, 1) & " MB downloaded"
        ProgressBar1.Value = e.ProgressPercentage
    End Sub

    Private Sub WC_DownloadFileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles WC.DownloadFileCompleted
        ' The installer starts only once the whole file is written and closed.
        If e.Error IsNot Nothing Then
            Label2.Text = "Download failed: " & e.Error.Message
        ElseIf Not e.Cancelled Then
            ' The launch is left to the next Timer1 tick instead of happening inside this handler.
            Timer1.Enabled = True
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' A cancelled download still raises DownloadFileCompleted, but with Cancelled set, so
        ' Timer1 is never enabled.
        WC.CancelAsync()

        If IO.File.Exists(dloadPath) Then
            ' The cancelled download may hold the file a moment; one that stays locked is left.
            Dim tries As Integer = 0
            While True
                Try
                    IO.File.Delete(dloadPath)
                    Exit While
                Catch
                    tries += 1
                    If tries >= 50 Then Exit While
                    Threading.Thread.Sleep(100)
                End Try

            End While
        End If
        ' End stops the process at once, so the tray icon is disposed first.
        Form1.NIcon.Dispose()
        End
    End Sub

    Private Sub frmUpdateAvailable_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtMsg.Text = Form1.msgNewVersion
        Me.ActiveControl = Me.Controls("btnCancel")
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        dloadPath = dloadfolder + "\" + Form1.InstallerFile
        ' InStr returns 0 when ".msi" is absent. A name containing it goes to msiexec /i with the
        ' path wrapped in quotes (Chr(34)) so that spaces survive. Any other file is started
        ' directly.
        If InStr(Form1.InstallerFile, ".msi") > 0 Then
            Dim Install As New Process
            Install.StartInfo.FileName = "msiexec"
            Install.StartInfo.Arguments = "/i " + Chr(34) + dloadPath + Chr(34)
            Install.Start()
        Else
            Process.Start(dloadPath)
        End If
        Form1.NIcon.Dispose()
        Form1.Quit_App()
    End Sub
End Class
End Namespace
