' Billing and shipping address kinds, written to JSON as their member names.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

<JsonConverter(GetType(StringEnumConverter))>
Public Enum AddressType
	Billing
	Shipping
End Enum
