' Appends one timestamped line per call to a log file that is named from today's date under the
' given folder.
Namespace AcctPortSrv
Public Class LogWriter
    Dim LogFileName As String

    Public Sub WriteLog(ByVal LogPath As String, ByVal strLog As String)
        ' The year, zero-padded month and zero-padded day make the name, so each calendar day gets
        ' its own file.
        LogFileName = Today.Year.ToString + twodigitmonth(Today.Month) + twodigitday(Today.Day) + "_sync_log.log"

        ' Fixed file number 2 is opened in append mode and closed on every call.
        FileOpen(2, LogPath + "\" + LogFileName, OpenMode.Append, OpenAccess.ReadWrite, OpenShare.Shared)
        Dim LogString = "[" + Today + " " + TimeOfDay + "]: " + strLog + vbNewLine
        Print(2, LogString)
        FileClose(2)
    End Sub

    Private Function twodigitmonth(ByVal month_num As Integer) As String
        ' A one-digit value gets a leading zero: 3 becomes "03", 11 stays "11".
        Dim month_num_str As String = month_num
        If month_num_str.Length = 1 Then
            Return "0" + month_num_str
        Else
            Return month_num_str
        End If
    End Function

    Private Function twodigitday(ByVal day_num As Integer) As String
        Dim day_num_str As String = day_num
        If day_num_str.Length = 1 Then
            Return "0" + day_num_str
        Else
            Return day_num_str
        End If
    End Function

End Class
End Namespace
