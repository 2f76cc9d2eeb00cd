' Two fee kinds, fixed and perc, written to JSON by name.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Namespace Payments
	<JsonConverter(GetType(StringEnumConverter))>
	Public Enum GALDETECTransactionFeeType
		fixed
		perc
	End Enum
End Namespace
