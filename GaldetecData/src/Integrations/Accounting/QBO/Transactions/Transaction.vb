' Newtonsoft.Json model of a single transaction row with amounts, entity and dates.
Imports Newtonsoft.Json

Namespace Integrations.Accounting.QBO.Transactions
Public Class Transaction
    Public Property transType As String
    Public Property transId As String
    Public Property createDate As DateTime
    ''' <summary>
    ''' transDate and dueDate go through ShortDateConverter, while createDate uses Newtonsoft's
    ''' default DateTime handling.
    ''' </summary>
    <JsonConverter(GetType(ShortDateConverter))>
    Public Property transDate As Date
    Public Property docNum As String
    Public Property entity_id As String
    Public Property entity_name As String
    <JsonConverter(GetType(ShortDateConverter))>
    Public Property dueDate As Date
    Public Property memo As String
    Public Property transAmount As Decimal
    Public Property openBalance As Decimal
End Class
End Namespace
