' Counts of customers, invoices, logins and enabled users for an account, with last login dates
' stored as Integer values.
Namespace App
Public Class galdetecAccountMetrics
    Public Property totalCustomerCount As Integer
    Public Property totalInvoiceCount As Integer
    Public Property staffLoginCount As Integer
    Public Property customerLoginCount As Integer
    Public Property lastStaffLoginDate As Integer
    Public Property lastCustomerLoginDate As Integer
    Public Property enabledCustomerCount As Integer
    Public Property enabledStaffCount As Integer
End Class
End Namespace
