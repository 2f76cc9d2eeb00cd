' Plain property bag for an invoice record from a billing API, whose lowercase names mirror the
' response keys.
Imports System.Web.Script.Serialization

Namespace Integrations.Billing.WHMCS
Public Class Invoice

    Public Property result As String
    Public Property invoiceid As Integer
    Public Property invoicenum As String
    Public Property userid As Integer
    ''' <summary>
    ''' Brackets let the reserved word Date serve as the property name date.
    ''' </summary>
    Public Property [date] As Date
    Public Property duedate As Date
    Public Property subtotal As Decimal
    Public Property credit As Decimal
    Public Property total As Decimal
    Public Property balance As Decimal
    Public Property status As String
    Public Property paymentmethod As String
    Public Property ccgateway As String

End Class
End Namespace
