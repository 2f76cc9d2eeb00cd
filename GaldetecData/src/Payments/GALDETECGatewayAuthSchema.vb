' Credential schemes a payment gateway may use, including none, written to JSON by member name.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

Namespace Payments
	<JsonConverter(GetType(StringEnumConverter))>
	Public Enum GALDETECGatewayAuthSchema
		paypalStd
		paypalExpressCheckout
		usernameTranskey
		secretPublicKey
		sourceKeyPIN
		oauth
		none
	End Enum
End Namespace
