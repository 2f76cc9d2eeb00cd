' Binds this install to one QuickBooks company file by having the user pick an existing account
' whose name and ListID are saved to settings. On load, Form1.flag_account_check chooses between
' first-time setup text, which starts Timer1 at once, and a mismatch warning whose Continue button
' reveals the same setup controls before starting Timer1. The timer's single tick runs
' Load_Accounts, which queries active accounts through AcctPort.QBSession, sorts them with
' fSortArray and fills Combo_account behind a placeholder entry. Button1 saves the chosen account
' and closes the form; either cancel button quits the application.
Namespace AcctPortSrv
Partial Public Class frmAccountCheck

    ''' <summary>
    ''' Kept at class level so btnContinue_Click can put the setup text back after the load handler
    ''' showed the warning instead.
    ''' </summary>
    Public Shared setupText As String

    Private Sub frmAccountCheck_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setupText = "In order to ensure that this instance of the Sync software is always bound to a "
        setupText = setupText & "single QuickBooks company file, you must specify an existing QuickBooks "
        setupText = setupText & "account that will not be deleted.  Each time this application loads or attempts "
        setupText = setupText & "to synchronize with QuadeTo.com, it will verify that this account exists." & vbCrLf & vbCrLf
        setupText = setupText & "We recommend using ""Accounts Payable"" or some account that will likely never be "
        setupText = setupText & "deleted from the company file."

        Dim warningText As String = "WARNING!!!!! " & vbCrLf & vbCrLf
        warningText = warningText & "The QuickBooks file you are currently running does NOT appear to be the file "
        warningText = warningText & "you have linked with your QuadeTo.com account. " & vbCrLf & vbCrLf
        warningText = warningText & "We HIGHLY recommend that you DO NOT continue unless you are absolutely sure "
        warningText = warningText & "that you are using the correct Company File." & vbCrLf & vbCrLf
        warningText = warningText & "Using a different Company File than the original can cause your QuickBooks file to become "
        warningText = warningText & "populated with another file's data." & vbCrLf & vbCrLf
        warningText = warningText & "AT A MINIMUM - BACKUP YOUR QUICKBOOKS FILE FIRST!"

        ' False means first-time setup, so accounts load straight away; otherwise the user must
        ' confirm the warning first.
        If Form1.flag_account_check = False Then
            label1.Text = setupText
            lblStatus.Visible = True
            pbar1.Visible = True
            Timer1.Enabled = True
        Else
            label1.Text = warningText
            btnCancel.Visible = True
            btnContinue.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Selection-sorts a two-dimensional array in place, using row sortBy as the key and treating
    ''' each column as one record. Text keys sort ascending by StrComp, numeric keys keep the larger
    ''' value first and so come out descending, and date keys come out earliest first. For example,
    ''' name keys "B","A","C" end as "A","B","C", each with its own ListID.
    ''' </summary>
    Public Function fSortArray(ByVal arToSort As Array, ByVal sortBy As Integer, ByVal compareDates As Boolean, ByVal IsNumericData As Boolean) As Array
        Dim iLast As Integer
        Dim iCurrent As Integer
        Dim iPosition As Integer
        Dim iSwap As Integer
        Dim sFirst As String
        Dim sCurrent As String
        Dim sHoldValue As String
        iLast = UBound(arToSort, 2)
        For iPosition = 0 To iLast
            sFirst = arToSort(sortBy, iPosition)
            ' Holds the index of the best candidate so far as a string; it is converted back with
            ' CDbl when deciding whether to swap.
            sHoldValue = iPosition
            For iCurrent = iPosition + 1 To UBound(arToSort, 2)
                If compareDates = False Then
                    If IsNumericData = True Then
                        If CInt(arToSort(sortBy, iCurrent)) > CInt(sFirst) Then
                            sFirst = arToSort(sortBy, iCurrent)
                            sHoldValue = iCurrent
                        End If
                    Else
                        If StrComp(arToSort(sortBy, iCurrent), sFirst) < 0 Then
                            sFirst = arToSort(sortBy, iCurrent)
                            sHoldValue = iCurrent
                        End If
                    End If
                Else
                    ' A non-date key restarts the whole sort as a text or numeric sort on the
                    ' partly reordered array, and that result is returned.
                    If Not IsDate(sFirst) Then
                        Return fSortArray(arToSort, sortBy, False, IsNumericData)
                    End If
                    ' DateDiff is positive when the candidate date is earlier than sFirst, so
                    ' earlier dates move forward.
                    If DateDiff("d", arToSort(sortBy, iCurrent), sFirst) > 0 Then
                        sFirst = arToSort(sortBy, iCurrent)
                        sHoldValue = iCurrent
                    End If
                End If
            Next iCurrent
            If CDbl(sHoldValue) <> iPosition Then
                ' Swaps every row of the two columns so a name never becomes separated from its
                ' ListID.
                For iSwap = 0 To UBound(arToSort, 1)
                    sCurrent = arToSort(iSwap, sHoldValue)
                    arToSort(iSwap, sHoldValue) = arToSort(iSwap, iPosition)
                    arToSort(iSwap, iPosition) = sCurrent
                Next iSwap
            End If
        Next iPosition
        Return arToSort
    End Function

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Disabled first so the tick runs Load_Accounts only once; Refresh paints the status text
        ' before the QuickBooks query blocks the form.
        Timer1.Enabled = False
        lblStatus.Text = "Loading Accounts..."
        Me.Refresh()
        Load_Accounts()

    End Sub

    ''' <summary>
    ''' Full name and ListID of each account in the combo, by combo index less one.
    ''' </summary>
    Private arrAccounts(,) As String

    ''' <summary>
    ''' Fills Combo_account with the company file's accounts sorted by name, after a placeholder
    ''' entry, and shows it for the choice.
    ''' </summary>
    Private Sub Load_Accounts()
        Dim qbErr As String = ""
        ' A Nothing result means the request failed, with the reason left in qbErr.
        Dim doc As Xml.XmlDocument = AcctPort.QBSession.Request("<AccountQueryRq><ActiveStatus>ActiveOnly</ActiveStatus></AccountQueryRq>", qbErr)
        If doc Is Nothing Then
            lblStatus.Text = "Unable to load accounts: " & qbErr
            Exit Sub
        End If

        Dim rets As Xml.XmlNodeList = doc.SelectNodes("//AccountRet")
        ' Row 0 holds the full name and row 1 the ListID, one column per account. With no accounts
        ' the column bound is -1, giving an empty array and a combo holding only the placeholder.
        ReDim arrAccounts(1, rets.Count - 1)
        For i As Integer = 0 To rets.Count - 1
            arrAccounts(0, i) = rets(i).SelectSingleNode("FullName").InnerText
            arrAccounts(1, i) = rets(i).SelectSingleNode("ListID").InnerText
        Next
        ' After sorting by name, array column i matches combo index i + 1.
        arrAccounts = fSortArray(arrAccounts, 0, False, False)

        Combo_account.Items.Clear()
        Combo_account.Items.Add("-- Select an Account --")
        For i As Integer = 0 To rets.Count - 1
            Combo_account.Items.Add(arrAccounts(0, i))
        Next
        ' Selecting the placeholder runs SelectedIndexChanged, which keeps Button1 disabled until
        ' a real account is picked.
        Combo_account.SelectedIndex = 0

        pbar1.Value = pbar1.Maximum
        lblStatus.Text = rets.Count & " Accounts Loaded"
        Label2.Visible = True
        Combo_account.Visible = True
        Combo_account.Enabled = True
        Button1.Visible = True
    End Sub

    ''' <summary>
    ''' Combo index minus one skips the placeholder: combo index 3 reads array column 2. The name
    ''' and ListID go to Form1 and to saved settings, and the check is marked valid before the form
    ''' closes.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Save: the chosen account binds this install to the open company file.
        Form1.chk_account_name = arrAccounts(0, Combo_account.SelectedIndex - 1)
        Form1.chk_account_id = arrAccounts(1, Combo_account.SelectedIndex - 1)
        My.Settings.chk_account_name = Form1.chk_account_name
        My.Settings.chk_account_id = Form1.chk_account_id
        My.Settings.Save()
        Form1.blnAccountCheckValid = True
        Form1.flag_account_check = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Same rule as the SelectedIndexChanged handler, applied whenever the combo text changes.
    ''' </summary>
    Private Sub combo_account_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Combo_account.TextChanged
        If Combo_account.SelectedIndex = 0 Then
            Button1.Enabled = False
        Else
            Button1.Enabled = True
        End If
    End Sub

    Private Sub combo_account_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Combo_account.SelectedIndexChanged
        ' Index -1 means nothing is selected, so the button stays disabled there as well as on the
        ' placeholder.
        If Combo_account.SelectedIndex <> 0 And Combo_account.SelectedIndex <> -1 Then
            Button1.Enabled = True
        Else
            Button1.Enabled = False
        End If
    End Sub

    Private Sub Combo_account_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Combo_account.Click
        ' Opens the list on any click so the user picks from the loaded accounts.
        Combo_account.DroppedDown = True
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' NIcon is disposed before Quit_App ends the application.
        Form1.NIcon.Dispose()
        Form1.Quit_App()
    End Sub

    ''' <summary>
    ''' Accepting the warning swaps in btnCancel2, restores the setup text and starts the same
    ''' timer-driven account load as the first-time path.
    ''' </summary>
    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        btnCancel.Visible = False
        btnCancel2.Visible = True
        btnContinue.Visible = False
        label1.Text = setupText
        lblStatus.Visible = True
        pbar1.Visible = True
        Label2.Visible = True
        Combo_account.Visible = True
        Button1.Visible = True
        Timer1.Enabled = True
    End Sub

    Private Sub btnCancel2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel2.Click
        Form1.NIcon.Dispose()
        Form1.Quit_App()
    End Sub
End Class
End Namespace
