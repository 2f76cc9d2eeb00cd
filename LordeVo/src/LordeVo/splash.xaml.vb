' Splash window that fades out and then opens the main window, either after 3 seconds or when its
' button is clicked.
Imports System.Windows.Threading
Imports System
Imports System.Windows.Media.Animation
Imports System.ComponentModel
Imports System.Windows

Namespace LordeVo
Public Class splash
    WithEvents timer1 As New DispatcherTimer
    WithEvents anim As New DoubleAnimation(0, TimeSpan.FromMilliseconds(500))
    Dim blnClosefinal As Boolean = False
    Dim winMain As New MainWindow

    Private Sub button_Click(sender As Object, e As RoutedEventArgs) Handles button.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each close before the fade has finished is cancelled and replaced by a 500 ms fade to zero
    ''' opacity. blnClosefinal lets the second Close through.
    ''' </summary>
    Private Sub splash_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If Not blnClosefinal Then
            e.Cancel = True
            Me.BeginAnimation(UIElement.OpacityProperty, anim)
        End If
    End Sub

    Private Sub anim_Completed(sender As Object, e As EventArgs) Handles anim.Completed
        blnClosefinal = True
        Me.Close()
        winMain.Show()

    End Sub

    Private Sub splash_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        timer1.Interval = TimeSpan.FromSeconds(3)
        timer1.IsEnabled = True
    End Sub

    Private Sub timer1_Tick(sender As Object, e As EventArgs) Handles timer1.Tick
        timer1.IsEnabled = False
        ' Clearing the WithEvents field unhooks Tick, so the timer cannot fire again.
        timer1 = Nothing
        Me.Close()
    End Sub
End Class
End Namespace
