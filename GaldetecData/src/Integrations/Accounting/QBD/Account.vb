' Holds one ledger account record: identifiers, names, description, balance, active flag and the
' account category, kept both as an enum value and as free text.
Namespace Integrations.Accounting.QBD
Public Class Account
    ''' <summary>
    ''' Values 0 to 15 run in sequence and atUnassigned stands apart at 100, so a stored integer
    ''' outside those values has no named member.
    ''' </summary>
    Public Enum atAccountType
        atAccountsPayable = 0
        atAccountsReceivable = 1
        atBank = 2
        atCostOfGoodsSold = 3
        atCreditCard = 4
        atEquity = 5
        atExpense = 6
        atFixedAsset = 7
        atIncome = 8
        atLongTermLiability = 9
        atNonPosting = 10
        atOtherAsset = 11
        atOtherCurrentAsset = 12
        atOtherCurrentLiability = 13
        atOtherExpense = 14
        atOtherIncome = 15
        atUnassigned = 100
    End Enum

    Public Property id As String
    Public Property recId As Integer
    Public Property account_name As String
    Public Property fullname As String
    Public Property account_description As String
    Public Property account_balance As Decimal
    ''' <summary>
    ''' account_type_id and account_type are set separately, and nothing here keeps them consistent.
    ''' </summary>
    Public Property account_type_id As atAccountType
    Public Property account_type As String
    Public Property account_sub_type As String
    Public Property active As Boolean
End Class
End Namespace
