' Holds five Boolean switches for dashboard behaviour, each False until a caller sets it.
Namespace Customers
Public Class DashboardSettings
    Public Property disableOnlinePayments As Boolean
    Public Property zeroDollarInvoices As Boolean
    Public Property filterZeroDollarFromEmails As Boolean
    Public Property defaultFilterZeroDollarInvoices As Boolean
    Public Property allowCustomerUpdateProfile As Boolean
End Class
End Namespace
