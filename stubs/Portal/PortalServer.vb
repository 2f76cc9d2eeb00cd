' Stand-in for the portal's /ws2/synch web service that the Windows Forms program syncs with
' (Form1.web_server): an HttpListener on https://localhost:<port>/ answering each path in the
' format the program reads (ADO XML recordsets, JSON, text), with its state seeded from a data
' file and kept in memory. Tests start it in-process (Start/Stop) and read or set its state; the
' account_status subscription gate answers "0|<notice>" unless a test sets PortalAccount.Active.
' It also stands in for the update host the update dialog downloads the installer from (HTTPS,
' reached through a CONNECT proxy the program finds in http_proxy).
Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json

Public Class PortalServer
    Public Service As New PortalService
    Public Accounts As New List(Of PortalAccount)
    ''' <summary>Answers a test sets for a path in place of the service's own (an error page, say); Load empties it.</summary>
    Public Replies As New Dictionary(Of String, String)
    Private m_listener As HttpListener

    ''' <summary>Makes (once) the local CA and the localhost certificate for the port; returns the CA file.</summary>
    Public Shared Function EnsureCertificate(ByVal port As Integer) As String
        Dim script = Path.Combine(Path.GetDirectoryName(New Uri(GetType(PortalServer).Assembly.CodeBase).LocalPath), "make-cert.sh")
        Dim p = Process.Start(New ProcessStartInfo("bash", """" & script & """ " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim ca = p.StandardOutput.ReadToEnd.Trim
        p.WaitForExit()
        If p.ExitCode <> 0 Then Throw New InvalidOperationException("make-cert.sh failed")
        Return ca
    End Function

    ''' <summary>
    ''' updatePort, when given, is the update host's proxy (http_proxy): it tunnels CONNECT to an
    ''' HTTPS listener on updatePort + 1 that serves GET /downloads/&lt;installer&gt; for any host name.
    ''' </summary>
    Public Sub Start(ByVal port As Integer, ByVal dataFile As String, Optional ByVal updatePort As Integer = 0)
        Load(dataFile)
        EnsureCertificate(port)
        m_listener = New HttpListener
        m_listener.Prefixes.Add("https://localhost:" & port & "/")
        If updatePort > 0 Then
            EnsureCertificate(updatePort + 1)
            m_listener.Prefixes.Add("https://*:" & (updatePort + 1) & "/")
            Dim proxy As New Sockets.TcpListener(IPAddress.Loopback, updatePort)
            proxy.Start()
            Dim tp As New Thread(Sub() Tunnel(proxy, updatePort + 1)) With {.IsBackground = True}
            tp.Start()
        End If
        m_listener.Start()
        Dim t As New Thread(AddressOf Listen) With {.IsBackground = True}
        t.Start()
    End Sub

    ''' <summary>The update host's proxy: answers CONNECT, then passes the bytes both ways to the HTTPS listener.</summary>
    Private Sub Tunnel(ByVal proxy As Sockets.TcpListener, ByVal httpsPort As Integer)
        While True
            Dim client = proxy.AcceptTcpClient()
            ThreadPool.QueueUserWorkItem(Sub()
                                             Try
                                                 Dim s = client.GetStream()
                                                 ' the request head ends with an empty line
                                                 Dim head As New StringBuilder
                                                 While Not head.ToString.EndsWith(vbCrLf & vbCrLf)
                                                     Dim b = s.ReadByte()
                                                     If b < 0 Then Exit While
                                                     head.Append(ChrW(b))
                                                 End While
                                                 Console.WriteLine(head.ToString.Split(ChrW(13))(0) & " -> update host")
                                                 If head.ToString.StartsWith("CONNECT ") Then
                                                     Using server As New Sockets.TcpClient("localhost", httpsPort)
                                                         Dim ok = Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
                                                         s.Write(ok, 0, ok.Length)
                                                         Dim up = server.GetStream()
                                                         Tasks.Task.WaitAny(s.CopyToAsync(up), up.CopyToAsync(s))
                                                     End Using
                                                 End If
                                                 client.Close()
                                             Catch ex As Exception
                                                 Console.Error.WriteLine("update host: " & ex.Message)
                                             End Try
                                         End Sub)
        End While
    End Sub

    Public Sub [Stop]()
        If m_listener IsNot Nothing Then m_listener.Close()
        m_listener = Nothing
    End Sub

    Public Sub Load(ByVal dataFile As String)
        Dim d = XDocument.Load(dataFile).Root
        Replies.Clear()
        Dim s = d.<service>.First
        Service = New PortalService With {.Version = s.@version, .ReleaseDate = s.@release_date, .InstallerFile = s.@installer,
            .Notes = s.@notes, .Message = s.@message, .Active = s.@active = "1", .MinSyncVersion = s.@min_sync_version, .StableSyncVersion = s.@stable_sync_version}
        Accounts = d.<account>.Select(Function(a) New PortalAccount With {.AccountId = a.@id, .SyncKey = a.@sync_key, .Password = a.@pass,
            .DataMonths = CInt(a.@data_months), .Notice = a.@notice,
            .Settings = a.<setting>.ToDictionary(Function(x) x.@name, Function(x) CLng(x.@date)),
            .CustomFields = a.<custom>.Select(Function(x) New CustomField With {.CustomerId = x.@cid, .Key = x.@key, .Value = x.@value}).ToList,
            .PendingAdds = a.<add>.Select(Function(x) New PendingAdd With {.DataType = x.@dt, .Id = x.@id, .AddAgg = x.Value.Trim}).ToList,
            .Users = a.<user>.Select(Function(x) New PortalUser With {.Id = x.@id, .Name = x.@name}).ToList}).ToList
    End Sub

    ''' <summary>The account a sync key belongs to, or Nothing.</summary>
    Public Function Account(ByVal syncKey As String) As PortalAccount
        Return Accounts.FirstOrDefault(Function(a) Not String.IsNullOrEmpty(syncKey) AndAlso a.SyncKey = syncKey)
    End Function

    Private Sub Listen()
        Dim l = m_listener
        While l.IsListening
            Dim ctx As HttpListenerContext
            Try
                ctx = l.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            ThreadPool.QueueUserWorkItem(Sub() Serve(ctx))
        End While
    End Sub

    Private Sub Serve(ByVal ctx As HttpListenerContext)
        Try
            If ctx.Request.HttpMethod = "GET" AndAlso ctx.Request.Url.AbsolutePath = "/downloads/" & Service.InstallerFile Then
                ' The update host: a small file under the data's installer name.
                Console.WriteLine(ctx.Request.RawUrl & " -> installer")
                Dim file = Encoding.UTF8.GetBytes(String.Concat(Enumerable.Repeat("Installer stand-in: " & Service.InstallerFile & vbLf, 8192)))
                ctx.Response.ContentType = "application/octet-stream"
                ctx.Response.ContentLength64 = file.Length
                ctx.Response.OutputStream.Write(file, 0, file.Length)
                ctx.Response.Close()
                Exit Sub
            End If
            Dim body = New StreamReader(ctx.Request.InputStream, Encoding.UTF8).ReadToEnd
            Dim reply As String
            SyncLock Me
                If Not Replies.TryGetValue(ctx.Request.Url.AbsolutePath, reply) Then reply = Answer(ctx.Request.Url.AbsolutePath, Web.HttpUtility.ParseQueryString(body))
            End SyncLock
            Console.WriteLine(ctx.Request.Url.AbsolutePath & " -> " & If(reply, "404").Split(ChrW(10))(0))
            If reply Is Nothing Then
                ctx.Response.StatusCode = 404
                reply = "Not found"
            End If
            Dim bytes = Encoding.UTF8.GetBytes(reply)
            ctx.Response.ContentType = If(reply.StartsWith("{"), "application/json", If(reply.StartsWith("<"), "text/xml", "text/plain"))
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        Catch ex As Exception
            Console.Error.WriteLine("portal: " & ex.Message)
        End Try
    End Sub

    Private Shared Function Json(ByVal o As Object) As String
        Return JsonConvert.SerializeObject(o)
    End Function

    Private Function Answer(ByVal path As String, ByVal f As NameValueCollection) As String
        Dim acct = Account(f("synckey"))
        Select Case path
            Case "/ws2/synch/check_service.html"
                Return Rowset({"current_server_version", "current_server_release_date", "service_notes", "InstallerFile", "service_active", "service_message"},
                    {New Object() {Service.Version, Service.ReleaseDate, Service.Notes, Service.InstallerFile, If(Service.Active, 1, 0), Service.Message}})
            Case "/ws2/synch/authCheck.html"
                ' Sign-in: the sync key, or (with an empty sync key) account id and password.
                If acct Is Nothing AndAlso String.IsNullOrEmpty(f("synckey")) AndAlso Not String.IsNullOrEmpty(f("pass")) Then
                    acct = Accounts.FirstOrDefault(Function(a) a.AccountId = f("accountID") AndAlso a.Password = f("pass"))
                End If
                If acct Is Nothing Then Return Json(New With {.result_code = 1, .error_message = "Invalid sync key or account ID and password."})
                Return Json(New With {.result_code = 0, .sync_key = acct.SyncKey, .account_id = CLng(acct.AccountId)})
            Case "/ws2/synch/account_status.html"
                If acct Is Nothing Then Return "0|The sync key is not valid."
                Return If(acct.Active, "1|Account active", "0|" & acct.Notice)
        End Select
        If acct Is Nothing Then
            Select Case path
                Case "/ws2/synch/setClientSetting.html", "/ws2/synch/getAllClientSettings.html", "/ws2/synch/syncCheckin.html"
                    Return Json(New With {.result_code = 1, .error_message = "Invalid sync key."})
                Case "/ws2/synch/getdb.html", "/ws2/synch/getDataMonths.html", "/ws2/synch/update_feedback.html", "/ws2/synch/update.html", "/ws2/synch/bal_update.html"
                    Return "Error: invalid sync key."
            End Select
            Return Nothing
        End If
        Select Case path
            Case "/ws2/synch/setClientSetting.html"
                Dim v As Long
                If String.IsNullOrEmpty(f("nam")) OrElse Not Long.TryParse(f("val"), v) Then Return Json(New With {.result_code = 1, .error_message = "Missing or invalid nam/val."})
                acct.Settings(f("nam")) = v
                Return Json(New With {.result_code = 0})
            Case "/ws2/synch/getAllClientSettings.html"
                Return Json(New With {.data = acct.Settings.Select(Function(kv) New With {.setting = kv.Key, .settingDate = kv.Value})})
            Case "/ws2/synch/getDataMonths.html"
                Return acct.DataMonths.ToString
            Case "/ws2/synch/syncCheckin.html"
                acct.CheckinVersion = f("version")
                Return Json(New With {.result_code = 0, .min_sync_version = Service.MinSyncVersion, .stable_sync_version = Service.StableSyncVersion,
                    .service_message = Service.Message, .error_message = ""})
            Case "/ws2/synch/getdb.html"
                Dim qt = If(f("qt"), "")
                If qt = "upd_custom_cus" Then
                    Return Rowset({"content_key", "content_value"}, acct.CustomFields.Where(Function(c) c.CustomerId = f("cid")).Select(Function(c) New Object() {c.Key, c.Value}))
                ElseIf qt = "super_users" Then
                    Return Rowset({"user_id", "user_name"}, acct.Users.Select(Function(u) New Object() {u.Id, u.Name}))
                ElseIf qt.EndsWith("_add") Then
                    Dim dt = qt.Substring(0, qt.Length - 4)
                    Return Rowset({"id", "add_agg"}, acct.PendingAdds.Where(Function(a) a.DataType = dt).Select(Function(a) New Object() {a.Id, a.AddAgg}))
                End If
                Return "Error: unknown query " & qt
            Case "/ws2/synch/update_feedback.html"
                ' Each post_N is "f0 | f1 | ..."; f0 is the id of the added record, which then leaves the waiting list.
                Dim n = 0
                For Each k In f.AllKeys.Where(Function(x) x IsNot Nothing AndAlso x.StartsWith("post_"))
                    Dim row As New FeedbackRow With {.DataType = f("dt"), .Fields = f(k).Split("|"c).Select(Function(x) x.Trim).ToArray}
                    acct.Feedback.Add(row)
                    acct.PendingAdds.RemoveAll(Function(a) a.DataType = row.DataType AndAlso a.Id = row.Fields(0))
                    n += 1
                Next
                Return "0|" & n & " records updated"
            Case "/ws2/synch/update.html"
                Try
                    XDocument.Parse(f("xml"))
                Catch ex As Exception
                    Return "1|The xml field is not valid XML."
                End Try
                acct.Uploads.Add(New Upload With {.DataType = f("dt"), .Xml = f("xml")})
                Return "0|Received"
            Case "/ws2/synch/bal_update.html"
                acct.Balances.Add(New BalanceUpdate With {.Customers = If(f("cus"), ""), .Invoices = If(f("inv"), "")})
                Return "0|Received"
        End Select
        Return Nothing
    End Function

    Private Shared ReadOnly NsS As XNamespace = "uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882"
    Private Shared ReadOnly NsDt As XNamespace = "uuid:C2F41010-65B3-11d1-A29F-00AA00C14882"
    Private Shared ReadOnly NsRs As XNamespace = "urn:schemas-microsoft-com:rowset"
    Private Shared ReadOnly NsZ As XNamespace = "#RowsetSchema"

    ''' <summary>A recordset in ADO's XML persistence format: the schema, then one z:row per record.</summary>
    Private Shared Function Rowset(ByVal columns As String(), ByVal rows As IEnumerable(Of Object())) As String
        Dim list = rows.ToList
        Dim et As New XElement(NsS + "ElementType", New XAttribute("name", "row"), New XAttribute("content", "eltOnly"))
        For i = 0 To columns.Length - 1
            ' Each column's type comes from the first row only: Integer values give "int" and
            ' anything else, or an empty row list, gives "string". ADO, when it saves a recordset,
            ' writes each field's declared type whatever the rows hold.
            Dim isInt = list.Count > 0 AndAlso TypeOf list(0)(i) Is Integer
            et.Add(New XElement(NsS + "AttributeType", New XAttribute("name", columns(i)), New XAttribute(NsRs + "number", i + 1),
                New XElement(NsS + "datatype", New XAttribute(NsDt + "type", If(isInt, "int", "string")))))
        Next
        et.Add(New XElement(NsS + "extends", New XAttribute("type", "rs:rowbase")))
        Dim data As New XElement(NsRs + "data")
        For Each r In list
            ' A Nothing value is written as an empty attribute, so a reader gets "" for it. ADO,
            ' when it saves a recordset, leaves out the attribute of a null field, and that field
            ' reads back as null.
            data.Add(New XElement(NsZ + "row", columns.Select(Function(c, i) New XAttribute(c, If(r(i), "")))))
        Next
        Return New XElement("xml", New XAttribute(XNamespace.Xmlns + "s", NsS), New XAttribute(XNamespace.Xmlns + "dt", NsDt),
            New XAttribute(XNamespace.Xmlns + "rs", NsRs), New XAttribute(XNamespace.Xmlns + "z", NsZ),
            New XElement(NsS + "Schema", New XAttribute("id", "RowsetSchema"), et), data).ToString
    End Function
End Class
