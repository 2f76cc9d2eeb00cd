' Gathers an account's billing plan into one object: identifiers, trial state, billing-cycle
' figures, nested metric and price objects, legacy billing options and payment provider settings.
' The class has no logic of its own, so values are whatever the code filling it sets.
Imports Galdetec.Data.App.Accounts

Namespace App.Accounts
Public Class Plan

    ''' <summary>
    ''' Creates each nested object up front, so a new Plan has no Nothing in these properties and
    ''' callers can set their fields directly.
    ''' </summary>
    Sub New()
        legacyBillingOptions = New legacyBillingOptions
        ' This is a separate instance from dataMetrics below, so values written to one do not show
        ' up in the other.
        legacyBillingOptions.planDataMetrics = New planDataMetrics
        dataMetrics = New planDataMetrics
        planCostMetrics = New PlanCostMetrics
        planBilling = New PlanBilling
        currentCustomerPrices = New CurrentCustomerPrices
        currentGALDETECPrices = New CurrentGALDETECPrices

    End Sub

        Public Property accountId As Integer
    Public Property billingId As Integer
    Public Property adminNotes As String
    Public Property staffCount As Integer
    Public Property creditBalance As Decimal
    Public Property billingDay As Integer

    ''' <summary>
    ''' Held as Integer, unlike the DateTime nextBillingDate in legacyBillingOptions, and nothing
    ''' links the two.
    ''' </summary>
    Public Property nextBillingDate As Integer
    Public Property daysRemainingInBillingCycle As Integer

    Public Property isTrial As Boolean
    Public Property trialDays As Integer
    Public Property trialStartDate As Integer
    Public Property trialEndDate As Integer
    Public Property trialExtendedDate As Integer
    Public Property trialExtendedDays As Integer
    Public Property trialExtendedCount As Integer
    Public Property trialDaysRemaining As Integer

    Public Property dataMetrics As planDataMetrics
    Public Property planCostMetrics As PlanCostMetrics
    Public Property planBilling As PlanBilling
    Public Property currentCustomerPrices As CurrentCustomerPrices
    Public Property currentGALDETECPrices As CurrentGALDETECPrices
    Public Property isLegacyPlan As Boolean

    Public Property legacyBillingOptions As legacyBillingOptions

    Public Property paypal_test_mode As Boolean
    Public Property stripe_test_mode As Boolean
    Public Property stripe_pk_test As String
    Public Property stripe_pk_live As String
    Public Property square_test_mode As Boolean
    Public Property square_sandbox_app_id As String
    Public Property square_prod_app_id As String


End Class
End Namespace
