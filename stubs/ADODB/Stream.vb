' Stand-in for ADO's ADODB.Stream (outside code the Windows Forms program creates with
' CreateObject("ADODB.Stream")): a text buffer with the members Form1 calls.
Imports System.Runtime.InteropServices

<ProgId("ADODB.Stream")>
Public Class Stream
    Private m_text As String
    Private m_open As Boolean

    ''' <summary>Character position; Recordset.Open reads the text from here.</summary>
    Public Property Position As Integer

    Public Sub Open()
        m_text = ""
        Position = 0
        m_open = True
    End Sub

    Public Sub WriteText(ByVal text As String)
        If Not m_open Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
        m_text = m_text.Substring(0, Position) & text
        Position = m_text.Length
    End Sub

    Friend Function ReadText() As String
        If Not m_open Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
        Dim s As String = m_text.Substring(Position)
        Position = m_text.Length
        Return s
    End Function

    Public Sub Close()
        m_open = False
        m_text = Nothing
    End Sub
End Class
