' Broad payment method categories, written to JSON as member names, not numbers.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

Namespace Payments
	<JsonConverter(GetType(StringEnumConverter))>
	Public Enum GALDETECPaymentGatewayType
		creditCard
		ach
		paypal
		checkDraft
		offlineCreditCard
		bankWire
		other
	End Enum
End Namespace
