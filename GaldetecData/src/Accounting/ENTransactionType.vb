' Explicit numbers, starting at 1, give each accounting transaction kind a fixed integer value.
Namespace Accounting
	Public Enum ENTransactionType
		Invoice = 1
		Payment = 2
		SalesOrder = 3
		Salesreceipt = 4
		CreditMemo = 5

	End Enum
End Namespace
