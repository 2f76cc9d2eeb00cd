' Stand-in for ADO's ADODB.Recordset (outside code the Windows Forms program creates with
' CreateObject("ADODB.Recordset")): opens a recordset persisted in ADO's XML format
' (s:Schema with the columns and their dt:type, rs:data with one z:row per record, a column
' missing from a row is Null) and walks it forward with the members Form1 calls.
Imports System.Globalization
Imports System.Runtime.InteropServices

<ProgId("ADODB.Recordset")>
Public Class Recordset
    Private Const NS_S As String = "uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882"
    Private Const NS_DT As String = "uuid:C2F41010-65B3-11d1-A29F-00AA00C14882"
    Private Const NS_RS As String = "urn:schemas-microsoft-com:rowset"
    Private Const NS_Z As String = "#RowsetSchema"

    Private m_names As New List(Of String)
    Private m_rows As New List(Of Object())
    Private m_pos As Integer
    Private m_open As Boolean

    ''' <summary>
    ''' ADO's Open also takes connection, cursor, lock and option arguments, and it throws when the
    ''' recordset is already open. This stub takes only the source, and a second call simply
    ''' replaces the columns and rows.
    ''' </summary>
    Public Sub Open(ByVal source As Object)
        Dim text As String
        If TypeOf source Is Stream Then text = DirectCast(source, Stream).ReadText() Else text = CStr(source)
        Dim doc As New XmlDocument
        doc.LoadXml(text)
        Dim ns As New XmlNamespaceManager(doc.NameTable)
        ns.AddNamespace("s", NS_S)
        ns.AddNamespace("rs", NS_RS)
        ns.AddNamespace("z", NS_Z)
        Dim cols = doc.SelectNodes("//s:Schema/s:ElementType/s:AttributeType", ns)
        If cols.Count = 0 Then Throw New COMException("Recordset cannot be created. Source XML is incomplete or invalid.")
        Dim attrNames As New List(Of String), types As New List(Of String)
        m_names.Clear()
        m_rows.Clear()
        For Each c As XmlElement In cols
            attrNames.Add(c.GetAttribute("name"))
            ' rs:name carries the column name when it is not a valid XML name.
            m_names.Add(If(c.HasAttribute("name", NS_RS), c.GetAttribute("name", NS_RS), c.GetAttribute("name")))
            Dim dt = TryCast(c.SelectSingleNode("s:datatype", ns), XmlElement)
            types.Add(If(dt Is Nothing, If(c.GetAttribute("type", NS_DT), ""), dt.GetAttribute("type", NS_DT)))
        Next
        For Each r As XmlElement In doc.SelectNodes("//rs:data/z:row", ns)
            Dim values(attrNames.Count - 1) As Object
            For i = 0 To attrNames.Count - 1
                values(i) = If(r.HasAttribute(attrNames(i)), Convert(r.GetAttribute(attrNames(i)), types(i)), DBNull.Value)
            Next
            m_rows.Add(values)
        Next
        m_pos = 0
        m_open = True
    End Sub

    Private Shared Function Convert(ByVal s As String, ByVal type As String) As Object
        Select Case type
            Case "int", "i4", "i2", "i1", "ui1", "ui2"
                Return Integer.Parse(s, CultureInfo.InvariantCulture)
            Case "i8", "ui4", "ui8"
                Return Long.Parse(s, CultureInfo.InvariantCulture)
            ' ADO's currency type fixed.14.4 reaches .NET as Decimal through ADO, but this stub
            ' returns a Double for it.
            Case "number", "r8", "float", "r4", "fixed.14.4"
                Return Double.Parse(s, CultureInfo.InvariantCulture)
            Case "boolean"
                Return s = "1" OrElse s.ToLower = "true"
            Case "dateTime", "date", "dateTime.tz"
                Return DateTime.Parse(s, CultureInfo.InvariantCulture)
            Case Else
                Return s
        End Select
    End Function

    Private Sub CheckOpen()
        If Not m_open Then Throw New COMException("Operation is not allowed when the object is closed.")
    End Sub

    Public ReadOnly Property EOF As Boolean
        Get
            CheckOpen()
            Return m_pos >= m_rows.Count
        End Get
    End Property

    Public ReadOnly Property RecordCount As Integer
        Get
            CheckOpen()
            Return m_rows.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal name As String) As Field
        Get
            CheckOpen()
            Dim i = m_names.FindIndex(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Throw New COMException("Item cannot be found in the collection corresponding to the requested name or ordinal.")
            If m_pos >= m_rows.Count Then Throw New COMException("Either BOF or EOF is True, or the current record has been deleted.")
            Return New Field(m_rows(m_pos)(i))
        End Get
    End Property

    Public Sub MoveNext()
        CheckOpen()
        If m_pos >= m_rows.Count Then Throw New COMException("Either BOF or EOF is True, or the current record has been deleted.")
        m_pos += 1
    End Sub

    Public Sub Close()
        CheckOpen()
        m_open = False
        m_rows.Clear()
    End Sub
End Class

''' <summary>One column of the current record.</summary>
Public Class Field
    Public ReadOnly Property Value As Object

    Friend Sub New(ByVal value As Object)
        Me.Value = value
    End Sub
End Class
