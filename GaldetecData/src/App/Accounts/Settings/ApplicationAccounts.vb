' Plain property classes hold account settings and requests: general portal settings, password
' reset requests, a WHMCS company profile, plan change and two-factor options, and per-gateway
' plan billing data. Every member is an auto-property, and none of the classes contains logic.
' PlanBilling creates its three gateway records when it is constructed, so they are not Nothing
' unless a caller assigns Nothing.
Imports Newtonsoft.Json
Imports Stripe
Imports Square.Models

Namespace App.Accounts.Settings
Public Class General
    ''' <summary>
    ''' Typed Object rather than a number, so it can hold a value of any type; code reading it must
    ''' check or convert the value before using it as minutes.
    ''' </summary>
    Public Property staffSessionTimeoutMinutes As Object
    Public Property invoiceRefNumberTemplate As String
    Public Property defaultStatementMonths As Integer
    Public Property logoutRedirectUrl As String
    Public Property statementAdjustMentLine As String
    Public Property enableStaffApplyCredits As Boolean
    Public Property enableCustomerApplyCredits As Boolean
    Public Property qboeAttachOnlyFlag As Boolean
    Public Property loginHtml As String
    Public Property mainHtml1 As String
    Public Property mainHtml2 As String
    Public Property customerPortalMessage As String
    Public Property accountSummaryStyle As Integer
    Public Property enabledOpenItemsRunningBalance As Boolean
    Public Property disableOnlinePayments As Boolean
    Public Property zeroDollarInvoices As Boolean
    Public Property filterZeroDollarFromEmails As Boolean
    Public Property allowCustomerPrivateMemo As Boolean
    Public Property allowCustomerUpdateProfile As Boolean
    Public Property defaultFilterZeroDollarInvoices As Boolean
End Class
End Namespace

Namespace App.Accounts
Public Class passwordResetEmailRequest
    Public Property emailAddress As String
    Public Property appHost As String
    Public Property token As String
End Class
Public Class WHMCSCompanyProfile
    Public Property clientId As Integer
    Public Property companyName As String
    Public Property address1 As String
    Public Property address2 As String
    Public Property city As String
    Public Property state As String
    Public Property postalCode As String
    Public Property country As String
    Public Property phoneNumber As String
    Public Property phoneNumberAlt As String
    Public Property email As String
    Public Property notifyEmail As String
End Class
Public Class PasswordResetRequest
    Public Property token As String
    Public Property password As String
End Class
Public Class PlanChangeRequest
    Public Property staffLicenseCount As Integer
    ''' <summary>
    ''' Decimal keeps the prorated amount in exact base-10 form, avoiding the binary rounding that
    ''' Double would add.
    ''' </summary>
    Public Property netPlanChangeProRated As Decimal
End Class

Public Class TwoFactorAuthSettings
    Public Property enableStaff2FA As Boolean
    Public Property enableCustomer2FA As Boolean
    Public Property TwoFactorIssuer As String
End Class

''' <summary>
''' The default gateways and the chosen gateways are separate strings, and nothing here keeps them
''' in step.
''' </summary>
Public Class PlanBilling
    Public Property defaultCardGateway As String
    Public Property defaultACHGateway As String
    Public Property cardGateway As String
    Public Property ACHGateway As String
    Public Property currentPaymentMethod As String
    ''' <summary>
    ''' The New clause creates this instance as part of constructing PlanBilling, and the next two
    ''' properties work the same way.
    ''' </summary>
    Public Property PayPalBillingData As New PayPalBillingData()
    Public Property stripeBillingData As New StripeBillingData()
    Public Property squareBillingData As New SquareBillingData()
End Class

Public Class PayPalBillingData
    Public Property hasLegacySubscriptionId As Boolean
    Public Property legacySubscriptionId As String
    Public Property referenceTransactionId As String
    Public Property referenceTransactionCreateDate As Integer
End Class

Public Class StripeBillingData
    Public Property CustomerId As String
    Public Property CardId As String
    ''' <summary>
    ''' The card and bank account objects sit beside their id strings, and nothing in this class
    ''' keeps each id matched to its object.
    ''' </summary>
    Public Property stripeCard As StripeCard
    Public Property ACHId As String
    Public Property stripeCustomerBankAccount As CustomerBankAccount
End Class

Public Class SquareBillingData
    Public Property CustomerId As String
    Public Property CardId As String
    ''' <summary>
    ''' Card here resolves through the Square.Models import.
    ''' </summary>
    Public Property squareCard As Card
End Class

End Namespace
