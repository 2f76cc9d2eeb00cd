' User kinds whose numbers ENAuthUserAllowedType and TimeLineUserType copy, so changing them
' changes those enums too.
Namespace Users
	Public Enum GALDETECUserType
		staff = 2
		customer = 12
	End Enum
End Namespace
