Namespace LordeVo
''' <summary>
''' Module for checking and validating QuickBooks Desktop connection status
''' </summary>
Module checkQBConnection
    ''' <summary>
    ''' Tests connection to QuickBooks Desktop and retrieves supported QBXML version
    ''' Updates UI connection status indicators and logs connection results
    ''' </summary>
    ''' <param name="silent">Whether to keep its messages out of the window's live log (the log file gets them either way)</param>
    ''' <returns>True if connection successful, False if failed</returns>
    Function CheckQuickBooksConnection(Optional silent As Boolean = True)
        Dim retMsg As String = ""
        mainWin.showQBConnectBusy()
        If initCompleted = False Then WriteLog("Checking QuickBooks Connection...", silent)
        Try
            ' Errors are ignored here. A session that failed to open shows up when the request
            ' runs and is handled by the catch below.
            SessionManager3.BeginSession("", QBFC14Lib.ENOpenMode.omDontCare)
        Catch ex As Exception
        End Try

        Dim cMsgSetReq As QBFC14Lib.IMsgSetRequest
        ' Built with the current version values, which this function may overwrite below.
        cMsgSetReq = SessionManager3.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)

        Dim hostQueryRq As QBFC14Lib.IHostQuery
        hostQueryRq = cMsgSetReq.AppendHostQueryRq()

        Dim qbXML As String
        qbXML = cMsgSetReq.ToXMLString()
        hostQueryRq = Nothing

        Dim cMsgSetResp As QBFC14Lib.IMsgSetResponse
        Try
            '''''' ----- Perform request
            cMsgSetResp = SessionManager3.DoRequestsFromXMLString(qbXML)

            ' Ended before the response is inspected, so every return below leaves the session
            ' closed.
            SessionManager3.EndSession()

            With cMsgSetResp
                ' Parsed as (non-zero and Error) or 500.
                If .ResponseList.GetAt(0).StatusCode <> 0 And .ResponseList.GetAt(0).StatusSeverity = "Error" Or .ResponseList.GetAt(0).StatusCode = 500 Then
                    mainWin.setQBConnectStatus("disconnected")
                    retMsg = "QuickBooks Connection Failed: " & .ResponseList.GetAt(0).StatusMessage & vbCrLf & "Please check that QuickBooks is running and your company file is open."
                    WriteLog(retMsg, silent)
                    mainWin.hideQBConnectBusy()
                    QBConnected = False
                    checkAppState()
                    Return False
                End If
            End With

            Dim oResp As QBFC14Lib.IResponse = cMsgSetResp.ResponseList.GetAt(0)

            Dim oHostRet As QBFC14Lib.IHostRet = oResp.Detail
            ''Check if installed version supports this QBXML Version  -- From QBFC14 Example
            QBXMLV = oHostRet.SupportedQBXMLVersionList.GetAt(oHostRet.SupportedQBXMLVersionList.Count - 1)
            ''Set the QBXML Versioning
            Dim versions() As String = QBXMLV.Split(".")
            ' "13.0" splits into 13 and 0. A value with no minor part throws, and both parts fall
            ' back to 6.0.
            Try
                QBXMLMajorVersion = versions(0)
                QBXMLMinorVersion = versions(1)
            Catch ex As Exception
                QBXMLMajorVersion = 6
                QBXMLMinorVersion = 0
            End Try
            ' The version text and the major and minor values are capped together. For example,
            ' with a maximum of 13 and a host reporting 16.0, QBXMLV becomes "13.0" and the major
            ' and minor values become 13 and 0.
            If QBXMLMajorVersion > maxQBXMLVSupported Then
                QBXMLV = maxQBXMLVSupported.ToString & ".0"
                QBXMLMajorVersion = maxQBXMLVSupported
                QBXMLMinorVersion = 0
            End If
            QBConnected = True
            mainWin.hideQBConnectBusy()
            mainWin.setQBConnectStatus("connected")
            checkAppState()
            If initCompleted = False Then WriteLog("QuickBooks Connected: QBXML Version " & QBXMLV, silent)
            ' The connection string uses the capped version text.
            QBCS = "ApplicationName='QuadeTo' QBXMLVersion='" & QBXMLV & "'"
            oHostRet = Nothing
            Return True
        Catch ex As Exception
            ' Guarded because the session may not be open or may already be ended.
            Try
                SessionManager3.EndSession()
            Catch se As Exception
                WriteLog(se.Message, False)
            End Try
            mainWin.hideQBConnectBusy()
            QBConnected = False
            checkAppState()
            mainWin.setQBConnectStatus("disconnected")
            retMsg = "QuickBooks Connection Failed. Please check that QuickBooks is running and your company file is open"
            WriteLog(retMsg, silent)
            retMsg = "QuickBooks Connection Error: " & ex.Message
            WriteLog(retMsg, silent)
            Return False
        End Try
    End Function
End Module
End Namespace
