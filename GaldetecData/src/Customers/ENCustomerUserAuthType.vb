' Customer-user access levels, implicitly numbered 0 to 2 by declaration order.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

Namespace Customers
	Public Enum ENCustomerUserAuthType
		AdminAccess
		BillingAccess
		CCAccess
	End Enum
End Namespace
