' Holds cost figures for a plan as plain values; nothing here computes totalEstPlanCost from the
' other fields.
Imports Galdetec.Data.App.Accounts

Namespace App.Accounts
Public Class PlanCostMetrics

    Public Property customerCountCost As Decimal
    Public Property invoiceCountCost As Decimal
    Public Property customersEnabledCost As Decimal
    Public Property staffUserCost As Decimal
    Public Property totalEstPlanCost As Decimal

End Class
End Namespace
