' Conditions an autopay rule can test, written to JSON by member name.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Namespace Customers.Automation
	<JsonConverter(GetType(StringEnumConverter))>
	Public Enum AutoPayAttributeType
		containsLineItem
		invTotallessThan
		invTotalGreaterThan
	End Enum
End Namespace
