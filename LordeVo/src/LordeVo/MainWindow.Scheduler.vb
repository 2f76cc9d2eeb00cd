' Handles the main window's sync scheduler and last-sync displays. Saving reads the interval or
' specific-time controls into one SyncSchedule, serializes it as a one-element JSON list and posts
' it to the sync API. The new schedule replaces syncMain.syncSchedules(0) only when the server
' answers 204. Loading fetches the schedule list from the API and pushes it back into the controls
' through setSchedulerUIElements. The public setters check Dispatcher.CheckAccess and re-invoke
' themselves through handler delegates, so worker threads can update the controls, and a timer
' clears the save message three seconds after each save attempt.
Imports Galdetec.Data.Integrations.Accounting.QBD.Sync
Imports System.Windows
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

Namespace LordeVo
Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow

    Public Sub setVisTextBlock(ctrl As System.Windows.Controls.TextBlock, vis As System.Windows.Visibility)
        ' Called off the UI thread, the call is sent through the handler delegate to the window's
        ' Dispatcher, and Dispatcher.Invoke blocks until it has run there. The args array must
        ' match the parameter order.
        If Not Dispatcher.CheckAccess() Then
            Dim args(1) As Object
            args(0) = ctrl
            args(1) = vis
            Dispatcher.Invoke(setVisTextBlockHandler, args)
        Else
            ctrl.Visibility = vis
        End If
    End Sub

    ''' <summary>
    ''' Shows the time and the label for one sync type. Its controls are found by name, so every
    ''' data type needs a matching pair of TextBlocks.
    ''' </summary>
    Public Sub setLastSyncData(dataType As String, lastSync As Date,
    Optional vis As System.Windows.Visibility = System.Windows.Visibility.Visible)
        ' Three arguments are passed, so vis goes along with them; without it the marshalled call
        ' would always fall back to Visible.
        If Not Dispatcher.CheckAccess() Then
            Dim args(2) As Object
            args(0) = dataType
            args(1) = lastSync
            args(2) = vis
            Dispatcher.Invoke(setLastSyncDataHandler, args)
        Else

            ' The same update runs once for each entry in syncMain.dataElements, so when that
            ' collection is empty no display changes.
            For Each de As KeyValuePair(Of String, DataElement) In syncMain.dataElements
                ' These two keys have no display pair and are skipped.
                If dataType <> "last_full_build" And dataType <> "last_sync_tim" Then
                    ' Strips the prefix to get the control stem, for example "last_sync_cus"
                    ' becomes "cus", which leads to cusLastSyncDisplay and cusLastSyncLabel.
                    Dim type As String = Replace(dataType, "last_sync_", "", 1)
                    Dim main_ctrl As System.Windows.Controls.TextBlock = getTextBlock(type & "LastSyncDisplay")
                    Dim add_ctrl As System.Windows.Controls.TextBlock = getTextBlock(type & "LastSyncLabel")
                    main_ctrl.Text = lastSync.ToString
                    main_ctrl.Visibility = vis
                    add_ctrl.Visibility = vis
                End If
            Next

        End If
    End Sub

    Private Sub btnCancelSyncJob_Click(sender As Object, e As RoutedEventArgs) Handles btnCancelSyncJob.Click
        ' lets tell the job to cancel
        syncMain.blnNeedsBalUpdate = False
        syncMain.deleteSyncJob(syncMain.syncJob.jobId, False)
        Call checkConnection.MotherShipPing()
    End Sub

    Private Sub btnUpdateVersion_Click(sender As Object, e As RoutedEventArgs) Handles btnUpdateVersion.Click
        Process.Start("https://downloads.example/installers/" & syncMain.qbSyncInstallerFile)
    End Sub

    ''' <summary>
    ''' Each last-sync display forwards its click to openDialogSetLastSync with the matching
    ''' set-last-sync button as the sender, so the dialog opens for that data type.
    ''' </summary>
    Private Sub actLastSyncDisplay_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles _
       actLastSyncDisplay.MouseLeftButtonUp
        openDialogSetLastSync(btnActSetLastSync, e)
    End Sub
    Private Sub ctpLastSyncDisplay_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles _
         ctpLastSyncDisplay.MouseLeftButtonUp
        openDialogSetLastSync(btnCtpSetLastSync, e)
    End Sub
    Private Sub cusLastSyncDisplay_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles _
         cusLastSyncDisplay.MouseLeftButtonUp
        openDialogSetLastSync(btnCusSetLastSync, e)
    End Sub
    Private Sub empLastSyncDisplay_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles _
         empLastSyncDisplay.MouseLeftButtonUp
        openDialogSetLastSync(btnEmpSetLastSync, e)
    End Sub
    Private Sub venLastSyncDisplay_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles _
         venLastSyncDisplay.MouseLeftButtonUp
        openDialogSetLastSync(btnVenSetLastSync, e)
    End Sub
    Private Sub itmLastSyncDisplay_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles _
         itmLastSyncDisplay.MouseLeftButtonUp
        openDialogSetLastSync(btnItmSetLastSync, e)
    End Sub
    Private Sub clsLastSyncDisplay_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles _
         clsLastSyncDisplay.MouseLeftButtonUp
        openDialogSetLastSync(btnClsSetLastSync, e)
    End Sub
    Private Sub pmdLastSyncDisplay_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles _
         pmdLastSyncDisplay.MouseLeftButtonUp
        openDialogSetLastSync(btnPmdSetLastSync, e)
    End Sub
    Private Sub trmLastSyncDisplay_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles _
         trmLastSyncDisplay.MouseLeftButtonUp
        openDialogSetLastSync(btnTrmSetLastSync, e)
    End Sub
    Private Sub taxLastSyncDisplay_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles _
         taxLastSyncDisplay.MouseLeftButtonUp
        openDialogSetLastSync(btnTaxSetLastSync, e)
    End Sub
    Private Sub invLastSyncDisplay_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles _
         invLastSyncDisplay.MouseLeftButtonUp
        openDialogSetLastSync(btnInvSetLastSync, e)
    End Sub
    Private Sub salLastSyncDisplay_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles _
         salLastSyncDisplay.MouseLeftButtonUp
        openDialogSetLastSync(btnSalSetLastSync, e)
    End Sub
    Private Sub ordLastSyncDisplay_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles _
         ordLastSyncDisplay.MouseLeftButtonUp
        openDialogSetLastSync(btnOrdSetLastSync, e)
    End Sub
    Private Sub payLastSyncDisplay_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles _
         payLastSyncDisplay.MouseLeftButtonUp
        openDialogSetLastSync(btnPaySetLastSync, e)
    End Sub
    Private Sub crdLastSyncDisplay_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles _
         crdLastSyncDisplay.MouseLeftButtonUp
        openDialogSetLastSync(btnCrdSetLastSync, e)
    End Sub
    Private Sub chkLastSyncDisplay_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles _
         chkLastSyncDisplay.MouseLeftButtonUp
        openDialogSetLastSync(btnChkSetLastSync, e)
    End Sub
    Private Sub jrnLastSyncDisplay_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles _
         jrnLastSyncDisplay.MouseLeftButtonUp
        openDialogSetLastSync(btnJrnSetLastSync, e)
    End Sub
    Private Sub bilLastSyncDisplay_MouseLeftButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles _
         bilLastSyncDisplay.MouseLeftButtonUp
        openDialogSetLastSync(btnBilSetLastSync, e)
    End Sub

    Private Sub force_job_start(sender As Object, e As RoutedEventArgs)
        ' lets tell the job to start
        If MsgBox("Are you sure you wish to force the current job to start? Do this only when instructed by support staff!", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            syncMain.startJobProcessing(syncMain.syncJob.jobId)
        End If

    End Sub
    Public Sub syncScheduleTypeClick(sender As Object, e As RoutedEventArgs)
        ' sender is late-bound here. Any sender not named syncTypeInterval selects tab 1, the
        ' specific-times page.
        If sender.Name = "syncTypeInterval" Then
            setActiveTab("shedulerTypeTab", 0)
        Else
            setActiveTab("shedulerTypeTab", 1)
        End If
    End Sub
    Public Sub cmdSaveSchedulerSettings()

        ' IsChecked is a nullable Boolean, and .Value needs the radio button to have a definite
        ' state.
        Dim interval As Boolean = syncTypeInterval.IsChecked.Value
        Dim time As Boolean = syncTypeSpecificTime.IsChecked.Value

        Dim newSyncSchedule As New SyncSchedule
        Dim newSched As New List(Of SyncSchedule)

        If interval Then
            With newSyncSchedule
                .scheduleName = "Default"
                .isActive = True
                .scheduleType = Galdetec.Data.Integrations.Accounting.QBD.Sync.syncScheduleType.intervals
                .syncTimeRange.SyncTimeRangeType = syncValidTimeRangeType.allDay
                .syncTimeRange.startTime = "00:00"
                .syncTimeRange.endTime = "23:59"
            End With
            Dim intInterval As Int16
            Try
                ' Text that is not a number, or that does not fit in Int16 (for example "40000"),
                ' falls back to 0 and is then raised to the minimum below.
                intInterval = CType(getTextBoxValue("txtInterval"), Int16)
            Catch ex As Exception
                intInterval = 0
            End Try
            ' lets adjust if we are minutes or hours
            If getComboBoxIsSelected("intervalTypeMinutes") Then
                ' we are minutes, make sure that we are not less than 10
                newSyncSchedule.intervalSchedule.intervalType = syncIntervalType.minutes
                ' In minutes mode "abc" becomes 0 and then 10, and "10" is written back into the
                ' text box so the screen shows the value that is saved.
                If intInterval < 10 Then
                    intInterval = 10
                    setTextBoxValue("txtInterval", CStr(intInterval))
                End If
            Else
                ' we are hours
                newSyncSchedule.intervalSchedule.intervalType = syncIntervalType.hours
                If intInterval < 1 Then
                    intInterval = 1
                    setTextBoxValue("txtInterval", CStr(intInterval))
                End If
            End If
            newSyncSchedule.intervalSchedule.interval = intInterval
        Else
            ' time schedule
            With newSyncSchedule
                .scheduleName = "Default"
                .isActive = True
                .scheduleType = Galdetec.Data.Integrations.Accounting.QBD.Sync.syncScheduleType.specificTimes

                ' Only the five time boxes time1 to time5 are read, and their order gives the
                ' order of specificTimes.
                For i = 1 To 5
                    ' A box still showing the mask's underscore prompt is treated as incomplete
                    ' and is left out.
                    If InStr(getTextBoxValue("time" & i.ToString), "_") = 0 Then
                        Dim newTime As New SpecificTimeShedule()
                        newTime.scheduledTime = getTextBoxValue("time" & i.ToString)
                        .specificTimes.Add(newTime)
                    End If
                Next
            End With
        End If

        ' at this point we have the new sync schedule, so lets save it to the mothership

        newSched.Add(newSyncSchedule)

        Dim syncSchedJson As String
        ' StringEnumConverter writes enum members by name, e.g. "intervals" and "minutes", not as
        ' numbers. The schedule is posted as a one-element list.
        syncSchedJson = JsonConvert.SerializeObject(newSched, Formatting.Indented,
        New JsonConverter() {New Newtonsoft.Json.Converters.StringEnumConverter()})
        ' now lets update the mothership
        If syncMain.sync_key <> "" And syncMain.qbSyncServiceActive Then

            Dim strURL As String = syncMain.syncAPIEndpoint & "SyncSchedules"
            Dim reqResult As New Galdetec.Data.App.PostResult
            ' ContentLength uses the UTF-8 byte count. This matches what the StreamWriter writes,
            ' since it defaults to UTF-8 without a byte-order mark; if the two differed the
            ' request would fail.
            Dim postData = System.Text.Encoding.UTF8.GetBytes(syncSchedJson)
            Dim StatusResult As Net.HttpStatusCode
            Dim request As Net.WebRequest = Net.WebRequest.Create(strURL)

            With request
                .Headers.Add("Authorization: " & syncMain.sync_key)
                .Method = "POST"
                .ContentType = "application/json"
                .ContentLength = postData.Length
                ' The request times out after ten seconds.
                .Timeout = 10000
            End With
            Try
                Using requestStream As IO.StreamWriter = New IO.StreamWriter(request.GetRequestStream())
                    requestStream.Write(syncSchedJson)
                    requestStream.Flush()
                    requestStream.Close()
                End Using
                Dim WebResponse As Net.HttpWebResponse = Nothing


                Try
                    WebResponse = CType(request.GetResponse, Net.HttpWebResponse)
                    StatusResult = WebResponse.StatusCode
                Catch ex As Net.WebException
                    ' An error status raises WebException, but its Response still carries the
                    ' server's status code, which is read here.
                    WebResponse = CType(ex.Response, Net.HttpWebResponse)
                    StatusResult = WebResponse.StatusCode
                End Try
                ' success is set true for now and is overturned below unless the status is 204.
                reqResult.success = True
                reqResult.errors = ""
                reqResult.httpStatusResult = StatusResult.ToString

                ' Closing the response sits in its own Try, so a failure here does not turn a
                ' saved schedule into an error.
                Try
                    WebResponse.Close()
                    request = Nothing

                Catch ex As Exception
                End Try

                ' Only 204 No Content counts as saved; any other status, including 200 OK, is
                ' reported as an error.
                If StatusResult <> Net.HttpStatusCode.NoContent Then
                    reqResult.success = False
                    reqResult.httpStatusResult = StatusResult.ToString
                    reqResult.errors = "Error saving sync schedule: " & StatusResult.ToString
                End If
            Catch ex As Exception
                request = Nothing
                reqResult.success = False
                reqResult.httpStatusResult = StatusResult.ToString
                reqResult.errors = "Error saving sync schedule: " & ex.Message
            End Try
            If reqResult.success Then
                ' Assumes syncSchedules already holds at least one entry; only the first slot is
                ' replaced.
                syncMain.syncSchedules(0) = newSyncSchedule
                setTextBlockAttr(syncMain.mainWin.scheduleSaveResult, Visibility.Visible, "Saved!", Media.Brushes.Green)
            Else
                setTextBlockAttr(syncMain.mainWin.scheduleSaveResult, Visibility.Visible, reqResult.errors, Media.Brushes.Red)
            End If
            ' The timer is restarted after each save attempt, and its Tick clears the message
            ' after three seconds.
            syncScheduleSaveMessageTimer.Interval = TimeSpan.FromSeconds(3)
            syncScheduleSaveMessageTimer.IsEnabled = True
        End If
    End Sub
    Private Sub syncScheduleSaveMessageTimer_Tick(sender As Object, e As EventArgs)
        ' Disabling the timer first makes each tick a one-shot clear.
        syncScheduleSaveMessageTimer.IsEnabled = False
        ' now lets clear the messages
        setTextBlockAttr(syncMain.mainWin.scheduleSaveResult, Visibility.Visible, "", Media.Brushes.Green)
    End Sub

    Public Sub setSchedulerUIElements()
        ' Each active schedule rewrites the same controls, so when several are active the last one
        ' in the list is what shows.
        For Each mySchedule As SyncSchedule In syncMain.syncSchedules
            If mySchedule.isActive Then
                If mySchedule.scheduleType = Galdetec.Data.Integrations.Accounting.QBD.Sync.syncScheduleType.intervals Then
                    setRadioButtonChecked("syncTypeInterval", True)
                    setRadioButtonChecked("syncTypeSpecificTime", False)
                    setActiveTab("shedulerTypeTab", 0)
                    If mySchedule.intervalSchedule.intervalType = syncIntervalType.minutes Then
                        setComboBoxIsSelected("intervalTypeMinutes", True)
                        setComboBoxIsSelected("intervalTypeHours", False)
                    Else
                        setComboBoxIsSelected("intervalTypeMinutes", False)
                        setComboBoxIsSelected("intervalTypeHours", True)
                    End If
                    setTextBoxValue("txtInterval", CStr(mySchedule.intervalSchedule.interval))
                Else
                    setRadioButtonChecked("syncTypeInterval", False)
                    setRadioButtonChecked("syncTypeSpecificTime", True)
                    setActiveTab("shedulerTypeTab", 1)
                    ' The five time boxes are blanked first, so slots that this schedule does not
                    ' fill do not keep times from earlier.
                    For i = 1 To 5
                        setMaskedTextBoxValue("time" & i.ToString, "")
                    Next
                    Dim cnt As Int16 = 0
                    For Each shedTime As SpecificTimeShedule In mySchedule.specificTimes
                        cnt += 1
                        ' An empty time still uses up its slot. With times "08:00", "", "17:00",
                        ' time1 and time3 are filled and time2 stays blank.
                        If shedTime.scheduledTime <> "" Then setMaskedTextBoxValue("time" & cnt.ToString, shedTime.scheduledTime)
                    Next
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Uses the same Dispatcher marshalling as setVisTextBlock, passing its single argument in a
    ''' one-element array.
    ''' </summary>
    Public Sub setCurrCompanyFileLabel(company As String)
        If Not Dispatcher.CheckAccess() Then
            Dim args(0) As Object
            args(0) = company
            Dispatcher.Invoke(setCurrCompanyFileLabelHandler, args)
        Else
            currCoFile.Text = "Current Co File: " & company
        End If
    End Sub
    Public Sub getSyncSchedules()
        ' No fetch is made while the tab at index 1 is selected, so the controls there are not
        ' overwritten.
        If getSelectedTabIndex() <> 1 Then
            Dim strJSONResult As String
            Dim request As Net.WebRequest = Net.WebRequest.Create(syncMain.syncAPIEndpoint & "syncSchedules")
            With request
                .Headers.Add("Authorization: " & syncMain.sync_key)
                .Method = "Get"
                .Timeout = 10000
            End With
            Try
                Using resp As Net.WebResponse = request.GetResponse(), responseStream As New IO.StreamReader(resp.GetResponseStream())
                    strJSONResult = responseStream.ReadToEnd()
                End Using
                request = Nothing
            Catch ex As Exception
                request = Nothing

                ' On a network or HTTP failure the method returns without changing syncSchedules
                ' or the controls.
                Exit Sub
            End Try
            Dim jsonOBJ As New Newtonsoft.Json.JsonSerializerSettings()
            ' StringEnumConverter lets the enum members be read from their names, as they are
            ' written by cmdSaveSchedulerSettings.
            jsonOBJ.Converters.Add(New Newtonsoft.Json.Converters.StringEnumConverter())
            If strJSONResult <> "" Then
                Try
                    ' If deserialization fails, the error is logged and the previous list stays in
                    ' place.
                    syncMain.syncSchedules = JsonConvert.DeserializeObject(Of List(Of SyncSchedule))(
                strJSONResult, jsonOBJ)
                Catch ex As Exception
                    syncMain.WriteLog("Failed to load scheduler: " & ex.Message, False)
                End Try
            End If
            ' Runs even when the response was empty or could not be parsed, so the controls are
            ' refreshed from whatever syncSchedules now holds.
            Call setSchedulerUIElements()
        End If
    End Sub
End Class
End Namespace
