' Plain data holder for an add-on's name, integer id, decimal recurring amount and billing-cycle
' text, with no validation.
Namespace App.Accounts
Public Class productAddon
    Public Property addonName As String
    Public Property addonId As Integer
    Public Property recurringAmount As Decimal
    Public Property billingCycle As String
End Class
End Namespace
