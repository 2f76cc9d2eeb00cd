' Chooses whether QBD sync runs at specific times or at intervals.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Namespace Integrations.Accounting.QBD.Sync
	<JsonConverter(GetType(StringEnumConverter))>
	Public Enum syncScheduleType
		specificTimes
		intervals
	End Enum
End Namespace
