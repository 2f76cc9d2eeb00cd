' Declares property-only classes with no methods and no shared state: unit prices, usage counts
' and the fields of a registration request.
Imports Galdetec.Data.App
Imports Galdetec.Data.Constants
Imports Galdetec.Data.Constants.enums
Imports Newtonsoft.Json

Namespace App.Accounts
    Public Class CurrentGALDETECPrices
        ''' <summary>
        ''' Decimal keeps base-ten amounts exact, so a product such as 3 × 0.10 comes out as exactly
        ''' 0.30 with no binary rounding.
        ''' </summary>
        Public Property costPerStaffUser As Decimal
        Public Property costPerCustomerUser As Decimal
        Public Property costPerCustomerRecord As Decimal
        Public Property costPerInvoiceRecord As Decimal
    End Class

    Public Class planDataMetrics
        ''' <summary>
        ''' Integer counts read 0 when unset, so an unfilled object looks like zero usage rather
        ''' than missing data.
        ''' </summary>
        Public Property customerCount As Integer
        Public Property invoiceCount As Integer
        Public Property customersEnabled As Integer
        Public Property staffEnabled As Integer
    End Class

    Public Class RegistrationRequest
        ''' <summary>
        ''' Every field is a String with no checks here, and an unset one is Nothing.
        ''' </summary>
        Public Property firstname As String
        Public Property lastname As String
        Public Property email As String
        Public Property password As String
        Public Property accountingIntegration As String
        Public Property companyName As String
        Public Property portalHost As String
    End Class

    Public Class Registration
    End Class
End Namespace
