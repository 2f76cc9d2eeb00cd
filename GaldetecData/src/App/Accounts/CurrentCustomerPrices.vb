' Holds the per-unit customer prices for staff users, customer users, customer records and invoice
' records.
Imports Galdetec.Data.App.Accounts

Namespace App.Accounts
Public Class CurrentCustomerPrices

    Public Property costPerStaffUser As Decimal
    Public Property costPerCustomerUser As Decimal
    Public Property costPerCustomerRecord As Decimal
    Public Property costPerInvoiceRecord As Decimal
End Class
End Namespace
