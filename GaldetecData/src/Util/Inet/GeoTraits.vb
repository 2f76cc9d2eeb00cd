' Carries one value, an IP address held as a string.
Namespace Util.Inet
	Public Class GeoTraits
		Public Property ip_address As String
	End Class
End Namespace
