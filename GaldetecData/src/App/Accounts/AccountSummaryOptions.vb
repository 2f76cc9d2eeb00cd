' Holds account summary display settings: a Decimal balance, several currency and locale fields,
' and flags for running balances and private memos.
Namespace App.Accounts
    Public Class AccountSummaryOptions
        Property account_balance As Decimal
        Property currency_code As String
        Property statement_adjustment_line As String
        Property open_items_running_bal As Boolean
        Property allowCusPrivateMemo As Boolean
        Property currency_desc As String
        Property currency As currency_definition
        Property lcid As String
        Property locale As String
    End Class


End Namespace
