' Keeps the in-memory last_sync table in step with a remote sync service and mirrors each entry
' onto the main window. getAllSyncTimes fetches the stored times, seeds defaults through
' checkSyncSettingName for data elements that lack an entry, then displays every entry.
' checkSyncSettingName writes each default back through setSyncTime, which is also the path for
' later changes: it PUTs the time and updates cache and display only after the server responds.
Imports Galdetec.Data.Integrations.Accounting.QBD
Imports Galdetec.Data.Integrations.Accounting.QBD.Sync
Imports Newtonsoft.Json
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Windows
Namespace LordeVo
Module syncTimes

    Public Sub getAllSyncTimes()
        Dim request = WebRequest.Create(syncAPIEndpoint & "syncTimes")
        With request
            .Headers.Add("Authorization: " & sync_key)
            .Method = "Get"
            .Timeout = 10000
        End With
        Dim allTimesResults As String
        Try
            ' Any failure, including the 10-second timeout or a non-success HTTP status, lands in
            ' the Catch and returns silently, leaving last_sync unfilled and nothing seeded or
            ' displayed.
            Using resp As WebResponse = request.GetResponse(), allTimesStream As New StreamReader(resp.GetResponseStream())
                allTimesResults = allTimesStream.ReadToEnd()
            End Using
            request = Nothing
        Catch ex As Exception
            request = Nothing
            Return
        End Try
        ' The body must be a JSON object mapping each setting name to an integer time, which
        ' UTCToLocalDate converts.
        Dim allTimes As Dictionary(Of String, Integer) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Integer))(allTimesResults)
        For Each st As KeyValuePair(Of String, Integer) In allTimes
            last_sync.Add(st.Key, UTCToLocalDate(st.Value))
        Next
        'create updated timestamps based on settings in case new
        For Each de As KeyValuePair(Of String, DataElement) In dataElements
            ' Runs after the server entries are loaded, so only names the server lacks get
            ' defaults. The key is "last_sync_" plus the element name.
            checkSyncSettingName("last_sync_" & de.Value.name, de.Value.description, de.Value.isTransaction)
        Next
        'set last syncs on main display
        For Each s As KeyValuePair(Of String, Date) In last_sync
            mainWin.setLastSyncData(s.Key, s.Value, Visibility.Visible)
        Next
    End Sub

    Public Sub setSyncTime(settingName As String, syncTime As Integer, Optional vis As Visibility = Visibility.Visible)
        Dim postData As String = JsonConvert.SerializeObject(syncTime)
        Dim byteArray() As Byte = Encoding.UTF8.GetBytes(postData)

        Dim request = WebRequest.Create(syncAPIEndpoint & "syncTimes?settingName=" & settingName)

        With request
            .Headers.Add("Authorization: " & sync_key)
            .Method = "Put"
            .ContentType = "application/json"
            .ContentLength = byteArray.Length
            .Timeout = 10000
        End With

        Try
            Using dataStream As Stream = request.GetRequestStream()
                dataStream.Write(byteArray, 0, byteArray.Length)
                dataStream.Close()
            End Using
            Using resp As WebResponse = request.GetResponse(), reader As New StreamReader(resp.GetResponseStream())
                reader.ReadToEnd()
            End Using
            request = Nothing
        Catch ex As Exception
            request = Nothing
            Return
        End Try
        ' Reached only after GetResponse succeeded, so the cache never holds a time the server
        ' refused.
        last_sync(settingName) = UTCToLocalDate(syncTime)
        mainWin.setLastSyncData(dataType:=settingName, lastSync:=UTCToLocalDate(syncTime), vis:=vis)
    End Sub

    Private Sub checkSyncSettingName(settingName As String, description As String, Optional isTransaction As Boolean = False)
        If Not last_sync.ContainsKey(settingName) Then
            Dim defaultLastSync As Date
            ' For last_sync_del the default looks back three months, for transaction elements
            ' data_months months (with data_months = 6, six months before now), and otherwise
            ' thirty years.
            If settingName = "last_sync_del" Then
                defaultLastSync = DateAdd(DateInterval.Month, -3, Now)
            Else
                If isTransaction Then
                    defaultLastSync = DateAdd(DateInterval.Month, -data_months, Now)
                Else
                    defaultLastSync = DateAdd(DateInterval.Year, -30, Now)
                End If
            End If
            Dim syncTime As Integer = UnixTime(defaultLastSync)
            ' Added locally before the PUT, so the entry exists even if setSyncTime fails, and the
            ' display loop in getAllSyncTimes still shows it.
            last_sync.Add(settingName, defaultLastSync)
            WriteLog("Setting " & description & " last sync: " & defaultLastSync, False)
            setSyncTime(settingName, syncTime)
        End If
    End Sub
End Module
End Namespace
