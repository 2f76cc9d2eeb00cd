' Units for a QBD sync interval, written to JSON as names.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Namespace Integrations.Accounting.QBD.Sync
	<JsonConverter(GetType(StringEnumConverter))>
	Public Enum syncIntervalType
		minutes
		hours
	End Enum
End Namespace
