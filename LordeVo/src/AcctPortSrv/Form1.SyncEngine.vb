Imports System.Xml

Namespace AcctPortSrv
Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    ' The sync engine: QuickBooks records changed since each type's last sync go to the server, and
    ' the server's new records of a type are added to QuickBooks.

    Private Sub Update_Customers()
        ReDim arrCusUPD(3, 0)
        QBAP_Update("cus")
    End Sub
    Private Sub Update_Customers_42520597()
        ReDim arrCusUPD(3, 0)
        Dim sXML As String = QBAP_Update("cus")
        If sXML = "" Then Exit Sub
        ' the custom fields of each customer sent
        Dim xmlDocument As XmlDocument = New XmlDocument()
        xmlDocument.LoadXml(sXML)
        For Each node As XmlNode In xmlDocument.SelectNodes("/QBXML/QBXMLMsgsRs/CustomerQueryRs/CustomerRet/ListID")
            Dim cus As New AcctPort.Customer
            cus.RefID = node.InnerText
            Update_Customer_Custom_Fields(cus)
        Next
    End Sub
    Private Sub Update_Employees()
        ReDim arrEmpUPD(3, 0)
        QBAP_Update("emp")
    End Sub
    Private Sub Update_Vendors()
        ReDim arrVenUPD(2, 0)
        QBAP_Update("ven")
    End Sub
    Private Sub Update_Items()
        ReDim arrItmUPD(2, 0)
        QBAP_Update("itm")
    End Sub
    Private Sub Update_TimeTracking()
        ReDim arrTimUPD(2, 0)
        QBAP_Update("tim")
    End Sub
    Private Sub Update_Invoices()
        ReDim arrInvUPD(2, 0)
        QBAP_Update("inv")
    End Sub
    Private Sub Update_Payments()
        ReDim arrPayUPD(2, 0)
        QBAP_Update("pay")
    End Sub
    Private Sub Update_CreditMemos()
        ReDim arrCrdUPD(2, 0)
        QBAP_Update("crd")
    End Sub
    Private Sub Update_Checks()
        ReDim arrChkUPD(2, 0)
        QBAP_Update("chk")
    End Sub

    ''' <summary>
    ''' Syncs one data type. The server's new records of the type are added to QuickBooks first and
    ''' their new IDs are reported back, then the QuickBooks records changed since the type's last
    ''' sync are sent. Only when the server accepts them does the last sync move, to the time this
    ''' run began. Returns the QuickBooks answer that was sent, or "".
    ''' </summary>
    Private Function QBAP_Update(ByVal dt As String) As String
        Dim run_start As Date = Now
        Dim last_sync As Date
        Dim sRq As String = ""
        Dim sResp As String
        Dim sFilter As String
        Dim sent As String = ""

        Select Case dt
            Case "act" : sRq = "AccountQueryRq" : last_sync = last_sync_act : CurrPBar = pbACT
            Case "cus" : sRq = "CustomerQueryRq" : last_sync = last_sync_cus : CurrPBar = pbCUS
            Case "emp" : sRq = "EmployeeQueryRq" : last_sync = last_sync_emp : CurrPBar = pbEMP
            Case "ven" : sRq = "VendorQueryRq" : last_sync = last_sync_ven : CurrPBar = pbVEN
            Case "itm" : sRq = "ItemQueryRq" : last_sync = last_sync_itm : CurrPBar = pbITM
            Case "cls" : sRq = "ClassQueryRq" : last_sync = last_sync_cls : CurrPBar = pbCLS
            Case "pmd" : sRq = "PaymentMethodQueryRq" : last_sync = last_sync_pmd : CurrPBar = pbPMD
            Case "trm" : sRq = "TermsQueryRq" : last_sync = last_sync_trm : CurrPBar = pbTRM
            Case "tax" : sRq = "SalesTaxCodeQueryRq" : last_sync = last_sync_tax : CurrPBar = pbTAX
            Case "tim" : sRq = "TimeTrackingQueryRq" : last_sync = last_sync_tim : CurrPBar = pbTIM
            Case "inv" : sRq = "InvoiceQueryRq" : last_sync = last_sync_inv : CurrPBar = pbINV
            Case "sal" : sRq = "SalesReceiptQueryRq" : last_sync = last_sync_sal : CurrPBar = pbSAL
            Case "pay" : sRq = "ReceivePaymentQueryRq" : last_sync = last_sync_pay : CurrPBar = pbPMT
            Case "crd" : sRq = "CreditMemoQueryRq" : last_sync = last_sync_crd : CurrPBar = pbCRD
            Case "chk" : CurrPBar = pbCHK
        End Select
        ' pbTimer ticks on the UI thread, so it is started there
        Me.Invoke(New MethodInvoker(Sub()
                                        CurrPBar.Value = 0
                                        pbTimer.Enabled = True
                                    End Sub))

        ' the types Update_Feedback knows take the server's new records first
        If InStr("cus emp ven itm tim inv pay crd chk", dt) > 0 Then Add_New_Records(dt)

        If sRq <> "" Then
            ' a type never synced starts where a full rebuild puts it: lists at 1/1/1980,
            ' transactions data_months back
            If last_sync < #1/1/1980# Then last_sync = IIf(InStr("inv sal pay crd", dt) > 0, DateAdd(DateInterval.Month, -data_months, Now), #1/1/1980#)
            If check_fullyear_ok(last_sync) Then
                If InStr("act cus emp ven itm cls pmd trm tax", dt) > 0 Then
                    sFilter = "<ActiveStatus>All</ActiveStatus><FromModifiedDate>" & QBDateTime(last_sync) & "</FromModifiedDate>"
                Else
                    sFilter = "<ModifiedDateRangeFilter><FromModifiedDate>" & QBDateTime(last_sync) & "</FromModifiedDate></ModifiedDateRangeFilter>"
                    If dt <> "tim" Then sFilter = sFilter & "<IncludeLineItems>true</IncludeLineItems>"
                End If
                WriteLog("Reading QuickBooks: " & dt & " changed since " & last_sync)
                sResp = QB_Request("<" & sRq & ">" & sFilter & "</" & sRq & ">")
                Try
                    If sResp <> "" Then
                        Dim xmlDocument As XmlDocument = New XmlDocument()
                        xmlDocument.LoadXml(sResp)
                        Dim rs As XmlNode = xmlDocument.SelectSingleNode("/QBXML/QBXMLMsgsRs/*")
                        If rs.Attributes("statusSeverity").Value = "Error" Then
                            WriteLog("QuickBooks Error: " & rs.Attributes("statusMessage").Value)
                        Else
                            WriteLog("Sending " & rs.ChildNodes.Count & " records: " & dt)
                            Dim result_string As String = Post2GALDETEC2(web_server & "/ws2/synch/update.html", "synckey=" & sync_key.Text & "&dt=" & dt & "&xml=" & System.Net.WebUtility.UrlEncode(sResp))
                            ' only a reply starting with "0" moves the last sync
                            If Strings.Left(result_string, 1) = "0" Then
                                Set_Last_Sync(dt, run_start)
                                WriteLog("Sync complete: " & dt)
                                sent = sResp
                            Else
                                WriteLog(result_string)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    WriteLog("Error sending records - " & ex.Message)
                End Try
            End If
        End If

        Me.Invoke(New MethodInvoker(Sub()
                                        pbTimer.Enabled = False
                                        CurrPBar.Value = CurrPBar.Maximum
                                    End Sub))
        Return sent
    End Function

    ''' <summary>
    ''' Adds the server's new records of a type (getdb.html rows id, add_agg) to QuickBooks, keeps
    ''' the new ListID/TxnID and EditSequence of each in the type's arrXxxUPD and reports them back
    ''' with Update_Feedback.
    ''' </summary>
    Private Sub Add_New_Records(ByVal dt As String)
        WriteLog("Checking for new records: " & dt)
        Dim sResp As String = Post2GALDETEC(web_server & "/ws2/synch/getdb.html", "synckey=" & sync_key.Text & "&qt=" & dt & "_add")
        ' server errors come back as text starting with "Error" instead of a recordset
        If sResp = "" Or Strings.Left(sResp, 5) = "Error" Then
            WriteLog("No new records read: " & sResp)
            Exit Sub
        End If

        Try
            Dim oStream, oRS As Object
            Dim ids As New List(Of String)
            Dim sAdd As String = ""
            oStream = CreateObject("ADODB.Stream")
            oStream.Open()
            oStream.WriteText(sResp)
            oStream.Position = 0
            oRS = CreateObject("ADODB.Recordset")
            oRS.Open(oStream)
            oStream.Close()
            Dim xmlDocument As XmlDocument = New XmlDocument()
            While Not oRS.EOF
                ids.Add(oRS("id").Value)
                ' each row holds an add aggregate (e.g. CustomerAdd), sent in its request
                xmlDocument.LoadXml(oRS("add_agg").Value)
                sAdd = sAdd & "<" & xmlDocument.DocumentElement.Name & "Rq>" & xmlDocument.OuterXml & "</" & xmlDocument.DocumentElement.Name & "Rq>"
                oRS.MoveNext()
            End While
            oRS.Close()
            If ids.Count = 0 Then Exit Sub

            WriteLog("Adding " & ids.Count & " records to QuickBooks")
            sResp = QB_Request(sAdd)
            If sResp = "" Then Exit Sub

            ' one answer per request, in order; customers and employees keep their name in a fourth
            ' row
            Dim k As Integer = IIf(dt = "cus" Or dt = "emp", 3, 2)
            Dim arrUPD(k, 0) As String
            Dim i As Integer = 0
            Dim n As Integer = 0
            xmlDocument.LoadXml(sResp)
            For Each rs As XmlNode In xmlDocument.SelectNodes("/QBXML/QBXMLMsgsRs/*")
                If rs.Attributes("statusCode").Value = "0" Then
                    arrUPD(0, n) = ids(i)
                    arrUPD(1, n) = rs.FirstChild.SelectSingleNode("ListID|TxnID").InnerText
                    arrUPD(2, n) = rs.FirstChild.SelectSingleNode("EditSequence").InnerText
                    If k = 3 Then arrUPD(3, n) = rs.FirstChild.SelectSingleNode("Name").InnerText
                    n = n + 1
                    ' the last column stays empty, as Update_Feedback expects
                    ReDim Preserve arrUPD(k, n)
                Else
                    WriteLog("QuickBooks Error (record " & ids(i) & "): " & rs.Attributes("statusMessage").Value)
                End If
                i = i + 1
            Next
            Select Case dt
                Case "cus" : arrCusUPD = arrUPD
                Case "emp" : arrEmpUPD = arrUPD
                Case "ven" : arrVenUPD = arrUPD
                Case "itm" : arrItmUPD = arrUPD
                Case "tim" : arrTimUPD = arrUPD
                Case "inv" : arrInvUPD = arrUPD
                Case "pay" : arrPayUPD = arrUPD
                Case "crd" : arrCrdUPD = arrUPD
                Case "chk" : arrChkUPD = arrUPD
            End Select
            If n > 0 Then Update_Feedback(dt)
        Catch ex As Exception
            WriteLog("Error adding records to QuickBooks - " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the last sync of one type, here and on the server, and shows it in the bar's tooltip.
    ''' </summary>
    Friend Sub Set_Last_Sync(ByVal dt As String, ByVal sync_date As Date)
        Dim pb As ProgressBar
        Select Case dt
            Case "act" : last_sync_act = sync_date : pb = pbACT
            Case "cus" : last_sync_cus = sync_date : pb = pbCUS
            Case "emp" : last_sync_emp = sync_date : pb = pbEMP
            Case "ven" : last_sync_ven = sync_date : pb = pbVEN
            Case "itm" : last_sync_itm = sync_date : pb = pbITM
            Case "cls" : last_sync_cls = sync_date : pb = pbCLS
            Case "pmd" : last_sync_pmd = sync_date : pb = pbPMD
            Case "trm" : last_sync_trm = sync_date : pb = pbTRM
            Case "tax" : last_sync_tax = sync_date : pb = pbTAX
            Case "tim" : last_sync_tim = sync_date : pb = pbTIM
            Case "inv" : last_sync_inv = sync_date : pb = pbINV
            Case "sal" : last_sync_sal = sync_date : pb = pbSAL
            Case "pay" : last_sync_pay = sync_date : pb = pbPMT
            Case "crd" : last_sync_crd = sync_date : pb = pbCRD
            Case Else : Exit Sub
        End Select
        SetClientSyncSetting("last_sync_" & dt, sync_date)
        ' a tooltip looks where the mouse is, so it is set on the UI thread
        Me.Invoke(New MethodInvoker(Sub()
                                        ttip1.SetToolTip(pb, sync_date)
                                        If dt = "cus" Then ttip1.SetToolTip(pbCTP, sync_date)
                                    End Sub))
    End Sub

    ''' <summary>
    ''' Sends the customer balances and the open invoices in QuickBooks to the server.
    ''' </summary>
    Private Sub Sync_Bal_Update()
        ' the sync of all types leaves this to blnDoSyncUpdate; a single type's caller decides itself
        If blnSingleItemSync = False And blnDoSyncUpdate = False Then Exit Sub
        WriteLog("Updating balances")
        Dim sResp As String = QB_Request("<CustomerQueryRq><ActiveStatus>All</ActiveStatus>" &
                                         "<IncludeRetElement>ListID</IncludeRetElement><IncludeRetElement>Balance</IncludeRetElement><IncludeRetElement>TotalBalance</IncludeRetElement></CustomerQueryRq>" &
                                         "<InvoiceQueryRq><PaidStatus>NotPaidOnly</PaidStatus>" &
                                         "<IncludeRetElement>TxnID</IncludeRetElement><IncludeRetElement>BalanceRemaining</IncludeRetElement><IncludeRetElement>AppliedAmount</IncludeRetElement></InvoiceQueryRq>")
        If sResp = "" Then Exit Sub
        Dim post_vars As String
        Try
            post_vars = "synckey=" & sync_key.Text & _
                        "&cus=" & System.Net.WebUtility.UrlEncode(ParseCustomerBalanceXML(sResp)) & _
                        "&inv=" & System.Net.WebUtility.UrlEncode(ParseInvoiceBalanceXML(sResp))
        Catch ex As Exception
            WriteLog("Error reading balances - " & ex.Message)
            Exit Sub
        End Try
        Dim result_string As String = Post2GALDETEC(web_server & "/ws2/synch/bal_update.html", post_vars)
        If Strings.Left(result_string, 1) = "0" Then
            WriteLog("Balances updated successfully")
        Else
            WriteLog(result_string)
        End If
    End Sub

    ''' <summary>
    ''' Runs qbXML requests in one QuickBooks session and returns the answer, or "" when QuickBooks
    ''' does not answer.
    ''' </summary>
    Private Function QB_Request(ByVal sRq As String) As String
        Try
            ' the application name is the one QBCS carries
            Return AcctPort.QBSession.Session(sRq, "continueOnError", QBXMLV, Split(QBCS, "'")(1))
        Catch ex As Exception
            WriteLog("QuickBooks Error: " & ex.Message)
            Return ""
        End Try
    End Function

End Class
End Namespace
