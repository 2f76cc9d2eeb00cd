' Whether QBD sync may run all day or only within a range.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Namespace Integrations.Accounting.QBD.Sync
	<JsonConverter(GetType(StringEnumConverter))>
	Public Enum syncValidTimeRangeType
		allDay
		timeRange
	End Enum
End Namespace
