' Pairs a currency code and name with its display format.
Namespace App
Public Class currency_definition
    Public Property currency_code As String
    Public Property currency_name As String
    Public Property currency_format As currencyFormat

End Class
End Namespace
