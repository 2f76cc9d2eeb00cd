' Kinds of record a timeline entry can refer to, numbered explicitly in steps of about five, with
' related kinds such as User2FA (116) placed in the gaps.
Namespace App.Timeline
	Public Enum TimelineEntityType
		User = 100
		Session = 105
		Password = 110
		UserProfile = 115
		User2FA = 116
		User2FAManualCodes = 117
		Payment = 120
		SalesReceipt = 125
		CreditMemo = 130
		Invoice = 135
		SalesOrder = 140
		Bill = 145
		Estimate = 150
		Email = 155
		EmailTemplate = 160
		InvoiceTemplate = 165
		SalesOrderTemplate = 170
		CreditMemoTemplate = 180
		EstimateTemplate = 185
		Customer = 190
		CustomerUser = 192
		CustomerBillingAutomation = 200
		CustomerPastDueAutomation = 210
		Staff = 250
		GALDETECInvoice = 260
		CheckDraft = 270
	End Enum
End Namespace
