' Carries a legacy plan's billing details, such as counts, costs, dates and payment method, as
' settable properties with no logic. Plan creates one in its constructor.
Imports Galdetec.Data.App.Accounts

Namespace App.Accounts
Public Class legacyBillingOptions
        Public Property billingCycle As String
        Public Property regDate As DateTime
        ''' <summary>
        ''' This class does not keep nextBillingDateUnix and nextBillingDate in step, so whoever
        ''' sets one must set the other.
        ''' </summary>
        Public Property nextBillingDateUnix As Integer
        Public Property nextBillingDate As DateTime
        Public Property daysUntilNextDueDate As Integer
        Public Property productId As Integer
        Public Property serviceId As Integer
        Public Property ProductName As String
        Public Property baseCustomerCount As Integer
        Public Property baseStaffCount As Integer
        Public Property planBaseCost As Decimal
        Public Property netCustomerCount As Integer
        Public Property netStaffCount As Integer
        Public Property customersInUse As Integer
        Public Property StaffInUse As Integer
        Public Property CustomersRemaining As Integer
        Public Property StaffRemaining As Integer
        Public Property adminNotes As String
        Public Property paymentMethod As String
        Public Property unUsedLegacyPlan As Decimal
        Public Property staffOptionCount As Integer
        Public Property staffOptionCost As Decimal
        ''' <summary>
        ''' Stays Nothing after New legacyBillingOptions, because the class has no constructor;
        ''' Plan's constructor assigns one.
        ''' </summary>
        Public Property planDataMetrics As planDataMetrics

        Public Property actualRecurringBillingAmount As Decimal

        Public Property billingLoginUrl As String

    End Class
End Namespace
