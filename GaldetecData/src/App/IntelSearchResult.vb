' Groups search hits into separate account, customer and invoice lists that all share the
' IntelSearchItem shape, with a totalRecords count beside them that is not derived from the lists.
Imports Galdetec.Data.Customers

Namespace App
Public Class IntelSearchResult
    Public Property Accounts As New List(Of IntelSearchItem)
    Public Property Customers As New List(Of IntelSearchItem)
    Public Property Invoices As New List(Of IntelSearchItem)
    Public Property totalRecords As Integer
End Class
Public Class IntelSearchItem
    Public Property AccountId As Integer
    Public Property AccountName As String
    Public Property PortalURL As String
    ''' <summary>
    ''' Unlike the result lists above, this list is not initialized and stays Nothing until
    ''' assigned.
    ''' </summary>
    Public Property customers As List(Of CustomerRecursivePath)
    Public Property CustomerId As String
    Public Property CustomerDisplayName As String
    Public Property CustomerBalance As Decimal
    Public Property CustomerTotalBalance As Decimal
    Public Property InvoiceId As String
    Public Property InvoiceDate As Date
    Public Property InvoiceRefnum As String
    Public Property InvoiceAmount As Decimal
    Public Property InvoiceBalance As Decimal
End Class
End Namespace
