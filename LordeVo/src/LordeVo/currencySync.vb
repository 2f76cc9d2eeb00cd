Imports Newtonsoft.Json

Namespace LordeVo
''' <summary>
''' Handles synchronization of QuickBooks currency master data
''' Processes currency list changes and uploads to API endpoints
''' </summary>
Public NotInheritable Class currencySync
    Private Shared elementName As String = "cur"

    ''' <summary>
    ''' Synchronizes currency list with QuickBooks and uploads changes to API
    ''' </summary>
    Public Shared Sub sync()
        ' Always sends the full currency list. No last-sync time is read or stored, so every call
        ' uploads all currencies.
        WriteLog("Refreshing currency list...", False)

        '''''' ----- Setup base variables for call:
        Dim baseDate As Date = Date.Parse("1980-01-01 00:00:00")
        Dim cMsgSetReq As QBFC14Lib.IMsgSetRequest
        Dim cMsgSetResp As QBFC14Lib.IMsgSetResponse
        Dim cRespList As QBFC14Lib.IResponse
        Dim cQBXML As String
        Dim rtnSyncCnt As Integer = 0
        Dim curCount As Integer = 0
        Dim dataString As String = ""
        Dim dataSize As Integer = 0

        ' Reset before the request, as the other syncs do.
        newSyncStarted = False
        '''''' ----- Begin MsgSetRequest
        cMsgSetReq = SessionManager.CreateMsgSetRequest("US", QBXMLMajorVersion, QBXMLMinorVersion)

        ''Qb SDK Tells us these attributes improve performance:
        cMsgSetReq.Attributes.OnError = QBFC14Lib.ENRqOnError.roeContinue
        '''''' ----- Clear list
        cMsgSetReq.ClearRequests()
        ''   --> AppendCurrencyQueryRq: A currency query REQUEST.
        Dim curQuery1 As QBFC14Lib.ICurrencyQuery = cMsgSetReq.AppendCurrencyQueryRq()

        ' The fixed base date means the filter admits every currency record.
        With curQuery1
            ' Return all active (Inactive, Active, All)
            .ORListQuery.ListFilter.ActiveStatus.SetValue(QBFC14Lib.ENActiveStatus.asAll)
            ' Return records modified after /before date (NoDateRangeFilter = Modified on or after date)
            .ORListQuery.ListFilter.FromModifiedDate.SetValue(baseDate, False)
            ' metadata attribute specifies what data QuickBooks should return (MetaData, MetaDataAndResponseData, NoMetaData)
            ' Metadata will be returned slower than the other options.
            .metaData.SetValue(QBFC14Lib.ENmetaData.mdMetaDataAndResponseData)
        End With
        '''''' ----- Make the request and examine the response
        Try
            '''''' ----- Perform request
            cMsgSetResp = SessionManager.DoRequests(cMsgSetReq)
            '''''' ----- Get response
            cRespList = cMsgSetResp.ResponseList.GetAt(0)

            '''''' ----- Check for error at response level
            With cRespList
                ' And binds before Or: (non-zero and Error) or 500. Errors are only logged and
                ' nothing is uploaded.
                If .StatusCode <> 0 And .StatusSeverity = "Error" Or .StatusCode = 500 Then
                    WriteLog("Error: " & .StatusMessage, False)
                    Exit Sub
                End If
            End With

            ' The serialized response includes the metadata requested above, not only the record
            ' list.
            cQBXML = cMsgSetResp.ToXMLString()

            Dim curRetList As QBFC14Lib.ICurrencyRetList = cRespList.Detail
            Try
                curCount = curRetList.Count
            Catch ex As Exception
                ' If Detail is Nothing the count becomes 0, which skips serialization and upload.
                curCount = 0
            End Try

            rtnSyncCnt = rtnSyncCnt + curCount

            If curCount > 0 Then
                Dim doc As New System.Xml.XmlDocument()
                doc.LoadXml(cQBXML)
                dataString = JsonConvert.SerializeXmlNode(doc, Newtonsoft.Json.Formatting.None)

                ' Rounded with banker's rounding, so 2,560 bytes gives 2 kilobytes.
                dataSize = Math.Round(Text.Encoding.ASCII.GetByteCount(dataString) / 1024, 0)
                WriteLog("Serialized " & curCount & "  currency records, " & dataSize & " kilobytes.", False)
            Else
                WriteLog("No currency records found", False)
            End If
        Catch ex As Exception
            WriteLog("Error: " & ex.Message, False)
            Exit Sub
        End Try
        curQuery1 = Nothing

        If rtnSyncCnt > 0 Then
            WriteLog("Uploading currency list data...", False)
            ' The batch endpoint gets no job id, counts or sync stamp, so this upload is not tied
            ' to a sync job.
            Dim post_endpoint = syncAPIEndpoint & "qbCurrencies/batch"
            Dim result As New Galdetec.Data.App.PostResult
            result = uploadData(post_endpoint, dataString, "Currencies")
            ' A failed upload is only logged and nothing is retried.
            If result.success = False Then
                WriteLog(result.errors, False)
            Else
            End If
        Else
        End If
    End Sub
End Class
End Namespace
