' Access kinds take implicit values 0 to 4 by declaration order, so reordering renumbers them.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

Namespace App.Auth
	Public Enum ENUserAuthType
		AdminAccess
		BillingAccess
		CustomerAccess
		StaffAccess
		VendorAccess
	End Enum
End Namespace
