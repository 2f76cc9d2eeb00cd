Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

Namespace App.Auth
	Public Enum ENAuthUserAllowedType
		''' <summary>
		''' Mirrors GALDETECUserType numbers, so the two enums always stay in step.
		''' </summary>
		staff = Users.GALDETECUserType.staff
		customer = Users.GALDETECUserType.customer
		all = 100
		superUser = 110
		sysAdmin = 120
	End Enum
End Namespace
