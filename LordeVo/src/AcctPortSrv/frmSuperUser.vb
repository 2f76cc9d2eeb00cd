Namespace AcctPortSrv
Public Class frmSuperUser
    ' Lists the account's users on the server; the one chosen becomes Form1's super user.

    Dim user_ids As New List(Of String)

    Private Sub frmSuperUser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sResp As String = Form1.Post2GALDETEC(Form1.web_server & "/ws2/synch/getdb.html", "synckey=" & Form1.sync_key.Text & "&qt=super_users")
        ' server errors come back as text starting with "Error" instead of a recordset
        If sResp = "" Or Strings.Left(sResp, 5) = "Error" Then
            Form1.WriteLog("No users read: " & sResp)
            Exit Sub
        End If
        Dim oStream, oRS As Object
        oStream = CreateObject("ADODB.Stream")
        oStream.Open()
        oStream.WriteText(sResp)
        oStream.Position = 0
        oRS = CreateObject("ADODB.Recordset")
        oRS.Open(oStream)
        oStream.Close()
        While Not oRS.EOF
            user_ids.Add(oRS("user_id").Value)
            lstUsers.Items.Add(oRS("user_name").Value)
            oRS.MoveNext()
        End While
        oRS.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If lstUsers.SelectedIndex >= 0 Then
            Form1.super_user_id = user_ids(lstUsers.SelectedIndex)
            Form1.super_user_name = lstUsers.SelectedItem
        End If
        Me.Close()
    End Sub
End Class
End Namespace
