' Stand-in for QuickBooks Desktop (the host program the Windows Forms program syncs with), seen
' through its request processor, which the program creates with
' CreateObject("QBXMLRP2.RequestProcessor"). It answers qbXML requests from a company data file:
' an XML file whose root holds the company's ...Ret records (HostRet, AccountRet, CustomerRet,
' InvoiceRet, ...). The file is named by the environment variable QB_COMPANY_FILE, else it is
' company.xml beside this assembly. Adds and mods are written back to that file.
Imports System.Runtime.InteropServices

<ProgId("QBXMLRP2.RequestProcessor")>
Public Class RequestProcessor
    Private Shared ReadOnly FileLock As New Object
    Private m_connected As Boolean
    Private ReadOnly m_tickets As New List(Of String)

    ''' <summary>The company data file in use.</summary>
    Public Shared Function CompanyFile() As String
        Dim f = Environment.GetEnvironmentVariable("QB_COMPANY_FILE")
        If String.IsNullOrEmpty(f) Then f = Path.Combine(Path.GetDirectoryName(New Uri(GetType(RequestProcessor).Assembly.CodeBase).LocalPath), "company.xml")
        Return f
    End Function

    Public Sub OpenConnection2(ByVal appID As String, ByVal appName As String, ByVal connType As Integer)
        If String.IsNullOrEmpty(appName) Then Throw New COMException("An application name is required.", &H80040402)
        m_connected = True
    End Sub

    Public Function BeginSession(ByVal qbFileName As String, ByVal reqFileMode As Integer) As String
        If Not m_connected Then Throw New COMException("OpenConnection has not been called.", &H80040403)
        ' No company data file means QuickBooks is not running with a company open.
        If Not File.Exists(CompanyFile()) Then Throw New COMException("Could not start QuickBooks.", &H80040408)
        Dim ticket = Guid.NewGuid.ToString("B")
        m_tickets.Add(ticket)
        Return ticket
    End Function

    Public Function ProcessRequest(ByVal ticket As String, ByVal request As String) As String
        If Not m_tickets.Contains(ticket) Then Throw New COMException("Invalid ticket parameter.", &H80040401)
        SyncLock FileLock
            Dim doc = XDocument.Load(CompanyFile())
            Dim c As New Company(doc)
            Dim reply = c.Process(request)
            If c.Changed Then doc.Save(CompanyFile())
            Return reply
        End SyncLock
    End Function

    Public Sub EndSession(ByVal ticket As String)
        If Not m_tickets.Remove(ticket) Then Throw New COMException("Invalid ticket parameter.", &H80040401)
    End Sub

    Public Sub CloseConnection()
        m_tickets.Clear()
        m_connected = False
    End Sub
End Class
