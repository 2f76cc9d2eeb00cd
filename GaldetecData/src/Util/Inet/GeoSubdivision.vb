' Subdivision record holding a numeric id, an ISO code and string-keyed names.
Namespace Util.Inet
	Public Class GeoSubdivision
		Public Property geoname_id As Integer
		Public Property iso_code As String
		Public Property names As Dictionary(Of String, String)
	End Class
End Namespace
