' Holds an account's product, billing, pricing, trial, integration and usage data as one object.
' The plan billing, pricing and metrics objects are created along with the account, so they exist
' on a new instance without separate setup.
Namespace App
Public Class galdetecAccount
    Public Property accountId As Integer
    Public Property productId As Integer
    Public Property planBilling As New Accounts.PlanBilling
    Public Property currentCustomerPrices As New Accounts.CurrentCustomerPrices
    Public Property currentGALDETECPrices As New Accounts.CurrentGALDETECPrices
    Public Property accountMetrics As New galdetecAccountMetrics
    Public Property billingAdminNotes As String
    Public Property billingCycle As String
    Public Property isTrial As Boolean
    Public Property monthly_amount As Decimal
    Public Property monthly_amount_net As Decimal
    Public Property isLegacyPlan As Boolean
    Public Property discount_percent As Decimal
    Public Property discount_type As String
    Public Property accountBillingStatus As String
    ''' <summary>
    ''' nextDueDate is a Date while nextDueDateUnix is an Integer, and nothing here keeps the two in
    ''' step, so code that changes one must also update the other.
    ''' </summary>
    Public Property nextDueDate As Date
    Public Property nextDueDateUnix As Integer
    Public Property billingId As Integer
    Public Property trialDays As Integer
    Public Property trialStartDate As Integer
    Public Property unpaidInvoiceCount As Integer
    Public Property app_host As String
    Public Property company_name As String
    Public Property accountingIntegration As String
    Public Property accountingIntegrationConnected As Boolean
    Public Property last_sync_date As Integer
    Public Property date_added As Integer

End Class
End Namespace
