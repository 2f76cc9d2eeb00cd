Namespace LordeVo
''' <summary>
''' Appends timestamped lines to a daily log file under logPath.
''' </summary>
Public Class LogWriter
    'local variable(s) to hold property value(s)
    Private mvarLogPath As String 'local copy
    Private LogFileName As String

    Public Sub New(ByVal logPath As String)
        mvarLogPath = logPath
    End Sub

    Public Sub WriteLog(ByVal strLog As String)
        ' The name is rebuilt on every call, so a new file starts when the date changes.
        LogFileName = Today.Year.ToString() & twodigitmonth(Today.Month) & twodigitday(Today.Day) & "_sync.log"

        'Log all errors to a local file
        Dim strError2Log As String
        Try
            ' File number 2 is opened and closed within this call. Any failure is swallowed and
            ' the line is lost.
            FileOpen(2, mvarLogPath & "\" & LogFileName, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
            strError2Log = "[" & Today & " " & TimeOfDay & "]" & ": " & strLog & vbCrLf
            ' Print adds no line break, so vbCrLf ends each entry.
            Print(2, strError2Log)
            FileClose(2)
        Catch ex As Exception
            'If this fails, there's not much we can do further to log errors
            Try
                FileClose(2)
            Catch
            End Try
        End Try
    End Sub

    Private Function twodigitmonth(ByVal month_num As Integer) As String
        Return month_num.ToString("00")
    End Function

    Private Function twodigitday(ByVal day_num As Integer) As String
        Return day_num.ToString("00")
    End Function

    Public Property logPath() As String
        Get
            logPath = Me.mvarLogPath
        End Get
        Set(ByVal value As String)
            Me.mvarLogPath = value

        End Set
    End Property

End Class
End Namespace
