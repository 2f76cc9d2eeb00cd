' Staff and Customer reuse GALDETECUserType's 2 and 12, while automation and sync actors use 30 to
' 60.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

Namespace App.Timeline
	Public Enum TimeLineUserType
		Staff = Users.GALDETECUserType.staff '2
		Customer = Users.GALDETECUserType.customer '12
		BillingAutomation = 30
		PastDueAutomation = 40
		QBDSync = 50
		QBOSync = 60
	End Enum

End Namespace
