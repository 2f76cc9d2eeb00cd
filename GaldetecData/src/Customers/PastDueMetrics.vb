' Two integer past-due values, tier and aging, both starting at zero.
Namespace Customers
Public Class PastDueMetrics
    Public Property pastDueTier As Integer
    Public Property pastDueAging As Integer
End Class
End Namespace
