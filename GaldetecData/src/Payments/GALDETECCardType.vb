' Payment card brands, written to JSON as their lowercase member names rather than numbers.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

Namespace Payments
	<JsonConverter(GetType(StringEnumConverter))>
	Public Enum GALDETECCardType
		amex
		visa
		mastercard
		dinersclub
		discover
		jcb
		maestro
		laser
		elo
		unionpay
		visaelectron
		dankort
		hipercard
	End Enum
End Namespace
