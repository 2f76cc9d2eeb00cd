Imports AcctPort

Namespace AcctPortSrv
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Asks QuickBooks which qbXML versions it supports and keeps the newest in QBXMLV. False, with
    ''' QBConnected cleared, when QuickBooks does not answer.
    ''' </summary>
    Public Function CheckQuickBooksConnection() As Boolean
        WriteLog("Checking QuickBooks Connection...")
        Dim qbErr As String = ""
        Dim doc As XmlDocument = QBSession.Request("<HostQueryRq />", qbErr, "1.0")
        Dim versions As XmlNodeList = Nothing
        If doc IsNot Nothing Then versions = doc.SelectNodes("//HostRet/SupportedQBXMLVersion")

        If versions Is Nothing OrElse versions.Count = 0 Then
            QBConnected = False
            WriteLog("QuickBooks Connection Failed. Please check that QuickBooks is running and your company file is open. " & qbErr)
            Return False
        End If

        QBXMLV = versions(versions.Count - 1).InnerText
        QBConnected = True
        WriteLog("QuickBooks Connected: QBXML Version " & QBXMLV)
        Return True
    End Function

    ''' <summary>
    ''' Binds this install to one company file through an account that must exist in it. With
    ''' nothing stored yet, the recommended account is taken, or the user picks one; a stored
    ''' account the open file lacks brings up the warning. Without QuickBooks there is no file to
    ''' check, and start-up goes on.
    ''' </summary>
    Private Sub QBFileCheck()
        SplashScreen1.SetLabel1("Checking QuickBooks Company File...", ThreadDelay)
        If Not CheckQuickBooksConnection() Then
            blnAccountCheckValid = True
            Exit Sub
        End If

        If chk_account_id = "" Then
            SetQBCheckAccount()
            If flag_account_check Then
                ' No "Accounts Payable" in this file: set-up mode, the user picks the account.
                flag_account_check = False
                frmAccountCheck.ShowDialog()
            Else
                WriteSettings()
                blnAccountCheckValid = True
            End If
        Else
            Dim act As New Account
            If act.LoadByName(chk_account_name) And act.RefID = chk_account_id Then
                flag_account_check = False
                blnAccountCheckValid = True
            Else
                WriteLog("Company file check failed: account " & chk_account_name & " not found")
                flag_account_check = True
                frmAccountCheck.ShowDialog()
            End If
        End If
    End Sub

End Class
End Namespace
