' Pulls pending check transactions from the sync API, replays each one's prepared qbXML request
' into QuickBooks through SessionManager, and reports the successful adds back to the API.
' inboundSync drives the flow and updates the check row's icon, status text and progress bar in
' the main window. checkAdd appends each success to the module-level chkUpdateItems list, and
' portalFeedback posts that list. The list is cleared only when the post returns 204, so items
' from a failed post stay queued and go out again with the next run's items. When singleSync is
' set, inboundSync also re-enables the sync controls and restarts auto-sync.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Windows
Imports System.Windows.Media
Imports Galdetec.Data.Integrations.Accounting.QBD
Imports Galdetec.Data.Integrations.Accounting.QBD.Sync
Imports MaterialDesignThemes.Wpf
Imports Newtonsoft.Json
Imports QBFC14Lib

Namespace LordeVo
Module trans_check_sync
	Private elementName As String = "chk"
	''' <summary>
	''' Written by checkAdd and read and cleared by portalFeedback; it keeps its contents across
	''' calls to inboundSync until a feedback post succeeds.
	''' </summary>
	Private chkUpdateItems As New List(Of UpdateItem)

	Public Sub inboundSync()
		'begin
		If dataElements(elementName).inboundAdds > 0 Then
			mainWin.setVisPrg(mainWin.chkPrg, Visibility.Visible)

			Dim msg As String = "Fetching " & dataElements(elementName).descriptionPlural & "..."
			WriteLog(msg, False)
			mainWin.setMDIconAttr(mainWin.chkProcIcon, CType(472, PackIconKind), Brushes.Green, Visibility.Visible)
			mainWin.setTextBlockAttr(mainWin.chkProcStatusText, Visibility.Visible, msg, Brushes.Black)

			'perform aggregator GET request to retrieve data
			Dim mainRequest As WebRequest = WebRequest.Create(syncAPIEndpoint & "qbTransChecks")
			With mainRequest
				.Headers.Add("Authorization: " & sync_key)
				.Method = "Get"
				' Timeout is in milliseconds, so the GET gives up after 10 seconds and lands in
				' the Catch below.
				.Timeout = 10000
			End With
			Dim response As String
			Try
				Using resp As WebResponse = mainRequest.GetResponse(), sr As New StreamReader(resp.GetResponseStream())
					response = sr.ReadToEnd()
				End Using
				mainRequest = Nothing
			Catch ex As Exception
				mainWin.setMDIconAttr(mainWin.chkProcIcon, CType(472, PackIconKind), Brushes.Green, Visibility.Hidden)
				mainWin.setTextBlockAttr(mainWin.chkProcStatusText, Visibility.Visible, ex.Message, Brushes.Red)
				mainWin.setVisPrg(mainWin.chkPrg, Visibility.Hidden)
				mainRequest = Nothing

				' The single-sync cleanup is repeated here because the Exit Sub below skips the
				' matching block at the end of the method.
				If singleSync Then
					mainWin.setMDIconAttr(mainWin.chkProcIcon, CType(1325, PackIconKind), Brushes.DarkGreen, Visibility.Hidden)
					mainWin.setTextBlockAttr(mainWin.chkProcStatusText, Visibility.Hidden, "", Brushes.Black)
					mainWin.setVisPrg(mainWin.chkPrg, Visibility.Hidden)
					mainWin.setVisBtn(mainWin.btnCancelSyncJob, Visibility.Hidden)
					mainWin.enableSyncControls()
					If blnAutoSyncEnabled And Not mainWin.autoSyncTimer.IsEnabled Then
						mainWin.resetAutoSync()
					End If
					mainWin.setTextBlockAttr(mainWin.txtNextSync, Visibility.Hidden, "", CType(New BrushConverter().ConvertFrom("#dee3e5"), SolidColorBrush))
				End If

				WriteLog("Error retrieving " & dataElements(elementName).descriptionPlural & ": " & ex.Message, False)
				Exit Sub
			End Try

			mainWin.setMDIconAttr(mainWin.chkProcIcon, CType(1325, PackIconKind), Brushes.DarkGreen, Visibility.Visible)
			mainWin.setTextBlockAttr(mainWin.chkProcStatusText, Visibility.Visible, "Updating QuickBooks...", Brushes.Black)

			'process deserialized data
			Dim checkItems As IEnumerable(Of TransCheck) = JsonConvert.DeserializeObject(Of IEnumerable(Of TransCheck))(response)
			' Each check is added on its own; a failed add is logged inside checkAdd and left out
			' of chkUpdateItems, so it is not reported back.
			For Each chk In checkItems
				checkAdd(chk)
			Next

			mainWin.setMDIconAttr(mainWin.chkProcIcon, CType(1325, PackIconKind), Brushes.DarkGreen, Visibility.Hidden)
			mainWin.setTextBlockAttr(mainWin.chkProcStatusText, Visibility.Hidden, "", Brushes.Black)

			' The list can also hold items from an earlier run whose feedback post failed, so this
			' can fire even if every add in this run failed.
			If chkUpdateItems.Count > 0 Then portalFeedback()

			mainWin.setVisPrg(mainWin.chkPrg, Visibility.Hidden)
		End If

		If singleSync Then
			mainWin.setVisBtn(mainWin.btnCancelSyncJob, Visibility.Hidden)
			mainWin.enableSyncControls()

			'restart auto-sync timer if auto-sync is enabled (was disabled b/c single-sync)
			If blnAutoSyncEnabled And Not mainWin.autoSyncTimer.IsEnabled Then
				mainWin.resetAutoSync()
			End If

			mainWin.setTextBlockAttr(mainWin.txtNextSync, Visibility.Hidden, "", CType(New BrushConverter().ConvertFrom("#dee3e5"), SolidColorBrush))
		End If
	End Sub

	Private Sub checkAdd(chk As TransCheck)
		Dim mainRequestSet As IMsgSetRequest = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)

		Try
			' add_agg is sent as a complete qbXML request string, and only the first response in
			' the returned list is inspected.
			Dim mainResponseSet As IMsgSetResponse = SessionManager.DoRequestsFromXMLString(chk.add_agg)
			' And binds tighter than Or, so this fails on (nonzero code with severity "Error") or
			' on code 500. For example, code 1 with severity "Warn" passes, while code 500 fails
			' whatever its severity.
			If mainResponseSet.ResponseList.GetAt(0).StatusCode <> 0 And mainResponseSet.ResponseList.GetAt(0).StatusSeverity = "Error" Or mainResponseSet.ResponseList.GetAt(0).StatusCode = 500 Then
				WriteLog("Error adding check trans: " & mainResponseSet.ResponseList.GetAt(0).StatusMessage, False)
				Exit Sub
			End If
		Catch ex As Exception
			WriteLog("Error adding check trans: " & ex.Message, False)
			Exit Sub
		End Try

		' Both tempID and id take the check's own id, and editSequence is left empty for an add.
		Dim updateItem As New UpdateItem
		With updateItem
			.updateType = "add"
			.tempID = chk.id
			.id = chk.id
			.editSequence = ""
		End With

		chkUpdateItems.Add(updateItem)
	End Sub

	Private Sub portalFeedback()
		mainWin.setMDIconAttr(mainWin.chkProcIcon, CType(1359, PackIconKind), Brushes.Blue, Visibility.Visible)
		mainWin.setTextBlockAttr(mainWin.chkProcStatusText, Visibility.Visible, "Updating Record IDs...", Brushes.Black)

		' The whole pending list is serialized, including items carried over from earlier failed
		' posts.
		Dim strJson As String = JsonConvert.SerializeObject(chkUpdateItems)
		Dim byteData() As Byte = Encoding.UTF8.GetBytes(strJson)

		'perform aggregator POST request to send feedback
		Dim mainRequest As WebRequest = WebRequest.Create(syncAPIEndpoint & "updateFeedback?dataType=chk")
		With mainRequest
			.Headers.Add("Authorization: " & sync_key)
			.Method = "POST"
			.ContentType = "application/json"
			' The length is taken from the UTF-8 bytes, not the string, because multi-byte
			' characters make the two differ.
			.ContentLength = byteData.Length
			.Timeout = 10000
		End With

		Try
			Using postStream As Stream = mainRequest.GetRequestStream()
				postStream.Write(byteData, 0, byteData.Length)
				postStream.Close()
			End Using

			'will fire an error if response is an error (4xx or 5xx)
			Dim httpResponse As HttpStatusCode
			Dim feedbackResponse As HttpWebResponse = Nothing
			Try
				' GetResponse raises WebException for 4xx and 5xx statuses. The handler reads the
				' status from ex.Response instead of aborting. A WebException with no response
				' leaves this Nothing, and the outer Catch then handles it.
				feedbackResponse = DirectCast(mainRequest.GetResponse(), HttpWebResponse)
			Catch ex As WebException
				feedbackResponse = DirectCast(ex.Response, HttpWebResponse)
			End Try
			httpResponse = feedbackResponse.StatusCode

			feedbackResponse.Close()
			mainRequest = Nothing

			'write result to log
			If httpResponse <> HttpStatusCode.NoContent Then
				mainWin.setMDIconAttr(mainWin.chkProcIcon, CType(1359, PackIconKind), Brushes.Blue, Visibility.Hidden)
				mainWin.setTextBlockAttr(mainWin.chkProcStatusText, Visibility.Visible, httpResponse.ToString, Brushes.Red)
				WriteLog("updateFeedback Error: " & httpResponse.ToString, False)
				Exit Sub
			End If
		Catch ex As Exception
			mainWin.setMDIconAttr(mainWin.chkProcIcon, CType(1359, PackIconKind), Brushes.Blue, Visibility.Hidden)
			mainWin.setTextBlockAttr(mainWin.chkProcStatusText, Visibility.Visible, ex.Message, Brushes.Red)
			WriteLog("updateFeedback Error: " & ex.Message, False)
			mainRequest = Nothing
			Exit Sub
		End Try

		WriteLog("Check trans updateFeedback success: " & chkUpdateItems.Count & " records.", False)

		' This is reached only after a 204, so cleared items are never sent twice.
		chkUpdateItems.Clear()

		MotherShipPing()

		mainWin.setMDIconAttr(mainWin.chkProcIcon, CType(1359, PackIconKind), Brushes.Blue, Visibility.Hidden)
		mainWin.setTextBlockAttr(mainWin.chkProcStatusText, Visibility.Hidden, "", Brushes.Black)
	End Sub
End Module
End Namespace
