' Stand-in for the QuickBooks Online SDK's Intuit.Ipp.Data types that GaldetecData names
' (no served package holds them): empty classes, only the names used.
Namespace Intuit.Ipp.Data
Public Class Invoice
End Class

Public Class Line
End Class

Public Class SalesItemLineDetail
End Class

Public Class DescriptionLineDetail
End Class

Public Class DiscountLineDetail
End Class

Public Class SubTotalLineDetail
End Class

Public Class ReferenceType
End Class
End Namespace
