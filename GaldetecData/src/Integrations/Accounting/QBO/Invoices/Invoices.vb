' Extends the Intuit invoice and line types with typed line-detail properties and a nested Line2
' list, so a group line can hold its own lines in a tree.
Imports Intuit.Ipp.Data

Namespace Integrations.Accounting.QBO.Invoices
Public Class QBOInovice
    Inherits Intuit.Ipp.Data.Invoice

    ''' <summary>
    ''' Created with New, so a fresh invoice has an empty list rather than Nothing.
    ''' </summary>
    Public Property Line2 As New List(Of Galdetec.Data.Integrations.Accounting.QBO.Invoices.InvoiceLine)
End Class

Public Class InvoiceLine
    Inherits Intuit.Ipp.Data.Line

    Public Property SalesItemLineDetail As SalesItemLineDetail
    Public Property GroupLineDetail As GroupLineDetail
    Public Property DesriptionLineDetail As DescriptionLineDetail
    Public Property DiscountLineDetail As DiscountLineDetail
    Public Property SubTotalLineDetail As SubTotalLineDetail

End Class

Public Class GroupLineDetail
    Public Property GroupItemRef As ReferenceType
    Public Property Quantity As Decimal
    ''' <summary>
    ''' Not initialised, so it stays Nothing until assigned; each nested line may carry its own
    ''' GroupLineDetail.
    ''' </summary>
    Public Property Line2 As List(Of Galdetec.Data.Integrations.Accounting.QBO.Invoices.InvoiceLine)

End Class
End Namespace
