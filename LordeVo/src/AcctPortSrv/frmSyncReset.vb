Namespace AcctPortSrv
Public Class frmSyncReset
    ' Sets the last sync of the type chosen in Form1's reset list to a date the user picks, so the
    ' next sync of the type sends everything changed since then.

    Private Sub frmSyncReset_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label1.Text = "Reset the last sync of " & Form1.last_sync_item & " to:"
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim dt As String
        Select Case Form1.last_sync_item
            Case "All Data Types" : dt = "act cus emp ven itm cls pmd trm tax inv sal pay crd"
            Case "Accounts" : dt = "act"
            Case "Customers" : dt = "cus"
            Case "Employees" : dt = "emp"
            Case "Vendors" : dt = "ven"
            Case "Items" : dt = "itm"
            Case "Classes" : dt = "cls"
            Case "Pay Methods" : dt = "pmd"
            Case "Payment Terms" : dt = "trm"
            Case "Sales Tax Codes" : dt = "tax"
            Case "Invoices" : dt = "inv"
            Case "Payments" : dt = "pay"
            Case "CreditMemos", "Credits" : dt = "crd"
            Case Else : dt = ""
        End Select
        For Each d As String In Split(dt, " ")
            Form1.Set_Last_Sync(d, DateTimePicker1.Value.Date)
        Next
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
End Namespace
