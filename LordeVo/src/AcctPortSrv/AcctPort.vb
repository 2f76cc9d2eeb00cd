' The program's own QuickBooks object layer: list records read and changed through the QuickBooks
' request processor with qbXML, in the version that Form1.CheckQuickBooksConnection found.
Namespace AcctPort

Friend Module QBSession
    ''' <summary>
    ''' Sends one request (the inside of QBXMLMsgsRq) in its own session and returns the answer.
    ''' Returns Nothing, with LastError set, when QuickBooks does not answer or answers with an
    ''' error. A query that matches nothing is not an error.
    ''' </summary>
    Function Request(ByVal rq As String, ByRef LastError As String, Optional ByVal version As String = "") As XmlDocument
        If version = "" Then version = AcctPortSrv.Form1.QBXMLV
        Dim doc As New XmlDocument
        Try
            doc.LoadXml(Session(rq, "stopOnError", version))
        Catch ex As Exception
            LastError = ex.Message
            Return Nothing
        End Try

        Dim rs As XmlElement = doc.SelectSingleNode("/QBXML/QBXMLMsgsRs/*")
        If rs Is Nothing OrElse rs.GetAttribute("statusSeverity") = "Error" Then
            LastError = If(rs Is Nothing, "No answer from QuickBooks", rs.GetAttribute("statusMessage"))
            Return Nothing
        End If
        Return doc
    End Function

    ''' <summary>
    ''' Opens a QuickBooks session, runs the requests (the inside of QBXMLMsgsRq) in it and returns
    ''' the answer. Throws when QuickBooks does not answer.
    ''' </summary>
    Function Session(ByVal rq As String, ByVal onError As String, ByVal version As String, Optional ByVal appName As String = "QuadeTo") As String
        Dim rp As Object = CreateObject("QBXMLRP2.RequestProcessor")
        rp.OpenConnection2("", appName, 1)
        Try
            Dim ticket As String = rp.BeginSession("", 2)
            Try
                Return rp.ProcessRequest(ticket, "<?xml version=""1.0"" encoding=""utf-8""?><?qbxml version=""" & version & """?>" &
                                                 "<QBXML><QBXMLMsgsRq onError=""" & onError & """>" & rq & "</QBXMLMsgsRq></QBXML>")
            Finally
                rp.EndSession(ticket)
            End Try
        Finally
            rp.CloseConnection()
        End Try
    End Function

    Function Esc(ByVal value As String) As String
        Return System.Security.SecurityElement.Escape(value)
    End Function
End Module

Public Class Account
    Public RefID As String
    Public Name As String
    Public LastError As String

    ''' <summary>
    ''' Loads the account with this full name. False when the company file has none.
    ''' </summary>
    Public Function LoadByName(ByVal AccountName As String) As Boolean
        Dim doc As XmlDocument = QBSession.Request("<AccountQueryRq><FullName>" & Esc(AccountName) & "</FullName></AccountQueryRq>", LastError)
        If doc Is Nothing Then Return False
        Dim ret As XmlNode = doc.SelectSingleNode("//AccountRet")
        If ret Is Nothing Then Return False
        RefID = ret.SelectSingleNode("ListID").InnerText
        Name = ret.SelectSingleNode("FullName").InnerText
        Return True
    End Function
End Class

Public Class Customer
    Public RefID As String
    Public LastError As String

    ''' <summary>
    ''' Sets the customer's custom field (a public data extension) to the value.
    ''' </summary>
    Public Function UpdateCustomField(ByVal FieldName As String, ByVal FieldValue As String) As Boolean
        Dim rq As String = "<DataExtModRq><DataExtMod><OwnerID>0</OwnerID><DataExtName>" & Esc(FieldName) & "</DataExtName>" &
                           "<ListDataExtType>Customer</ListDataExtType><ListObjRef><ListID>" & Esc(RefID) & "</ListID></ListObjRef>" &
                           "<DataExtValue>" & Esc(FieldValue) & "</DataExtValue></DataExtMod></DataExtModRq>"
        Return QBSession.Request(rq, LastError) IsNot Nothing
    End Function
End Class

End Namespace
