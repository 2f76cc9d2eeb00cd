' Groups what a customer dashboard shows: names, address, balance with currency display settings,
' contact text, flags for which stored payment methods exist, and menu and user sub-objects.
Imports Galdetec.Data.App
Imports Galdetec.Data.App.Accounts

Namespace Customers
Public Class DashboardData

    Public Property firstName As String
    Public Property lastName As String
    Public Property fullName As String
    Public Property displayName As String
    Public Property companyAddress As Address
    ''' <summary>
    ''' This is Decimal, unlike the Double balances on Customer, so copying between the two needs a
    ''' conversion.
    ''' </summary>
    Public Property accountBalance As Decimal
    Public Property accountNumber As String
    Public Property currency As String
    Public Property currencyName As String
    Public Property currencyFormat As currencyFormat
    Public Property preferredDelivery As String
    ''' <summary>
    ''' Email and phone values are plain strings here, not the EmailAddress and PhoneNumber objects
    ''' that Customer uses.
    ''' </summary>
    Public Property invoiceToEmail As String
    Public Property contact As String
    Public Property phone As String
    Public Property cusEmail As String

    ''' <summary>
    ''' Each flag starts False until set.
    ''' </summary>
    Public Property hasAuthNetBankAccounts As Boolean
    Public Property hasAuthNetCards As Boolean
    Public Property hasAuthNetAltCards As Boolean
    Public Property hasStripeBankAccounts As Boolean
    Public Property hasStripeCards As Boolean
    Public Property hasQBPBankAccounts As Boolean
    Public Property hasQBPCards As Boolean
    Public Property hasUSAePayCards As Boolean


    Public Property customerMessage As String
    Public Property pastDueCount As Integer
    Public Property customMenu As New CustomMenu
    ''' <summary>
    ''' This list is not created with the instance and stays Nothing until assigned, unlike
    ''' customMenu and dashboardUserData.
    ''' </summary>
    Public Property customerQBAccounts As List(Of CustomerQBAccount)
    Public Property dashboardUserData As New DashboardUserData
End Class
End Namespace
