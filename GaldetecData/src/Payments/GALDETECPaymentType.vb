' Provider-and-method payment kinds with explicit numbers that skip 3, 5 and 13; with no converter
' attached, JSON holds the integers.
Namespace Payments
	Public Enum GALDETECPaymentType
		PayPalStandard = 1
		GALDETECCheckDraft = 2
		AuthorizeNetCreditCard = 4
		GALDETECOfflineCreditCard = 6
		GALDETECBankWire = 7
		PayJunctionCreditCard = 8
		StripeCreditCard = 9
		PayPalExpressCheckout = 10
		QBPCreditCard = 11
		QBPACH = 12
		AuthorizeNetACH = 14
		USAePayCreditCard = 15
		StripeACH = 16
		USAePayACH = 17
		WellsFargoACH = 18
		SquareCreditCard = 19


	End Enum
End Namespace
