' Plain data classes describing the geographic location of an IP address, in two shapes. IPGeo
' mirrors a nested record where city, continent and country each carry a geoname_id and a
' dictionary of names. GeoLoc holds a flatter form with single-string names, plus the IP address
' it describes. Both shapes share GeoLocation for coordinates, accuracy radius and time zone. None
' of these types has behaviour, and their lowercase underscore property names let Newtonsoft.Json
' bind same-named JSON keys without attributes.
Imports System.Net
Imports System.Web
Imports Newtonsoft.Json
Imports System.Net.Mail

Namespace Util.Inet

    ''' <summary>
    ''' Flat form: city and postal are plain strings here, where IPGeo wraps them in GeoCity and
    ''' GeoPostal.
    ''' </summary>
    Public Class GeoLoc
        Public Property city As String
        Public Property continent As GeoLocContinent
        Public Property country As GeoLocCountry
        Public Property location As GeoLocation
        Public Property postal As String
        Public Property registered_country As GeoLocRegisteredCountry
        Public Property subdivisions As List(Of GeoLocSubdivision)
        Public Property IPAddress As String
    End Class

    Public Class GeoLocContinent
        Public Property code As String
        Public Property name As String
    End Class

    Public Class GeoLocCountry
        Public Property iso_code As String
        Public Property name As String
    End Class

    Public Class GeoLocRegisteredCountry
        Public Property iso_code As String
        Public Property name As String
    End Class

    Public Class GeoLocSubdivision
        Public Property iso_code As String
        Public Property name As String
    End Class

    Public Class IPGeo
        Public Property city As GeoCity
        Public Property continent As GeoContinent
        Public Property country As GeoCountry
        Public Property location As GeoLocation
        Public Property postal As GeoPostal
        Public Property registered_country As GeoRegisteredCountry
        Public Property subdivisions As List(Of GeoSubdivision)
        Public Property traits As GeoTraits
    End Class

    Public Class GeoCity
        Public Property geoname_id As Integer
        Public Property names As Dictionary(Of String, String)
    End Class

    Public Class GeoContinent
        Public Property code As String
        Public Property geoname_id As String
        Public Property names As Dictionary(Of String, String)
    End Class

    Public Class GeoCountry
        Public Property geoname_id As Integer
        Public Property iso_code As String
        Public Property names As Dictionary(Of String, String)
    End Class

    ''' <summary>
    ''' Latitude and longitude use Decimal, so coordinates keep their exact decimal digits instead
    ''' of being rounded to binary floating point.
    ''' </summary>
    Public Class GeoLocation
        Public Property accuracy_radius As Integer
        Public Property latitude As Decimal
        Public Property longitude As Decimal
        Public Property metro_code As String
        Public Property time_zone As String
    End Class

    ''' <summary>
    ''' Wraps the postal code in an object, matching a nested postal field rather than GeoLoc's
    ''' plain postal string.
    ''' </summary>
    Public Class GeoPostal
        Public Property code As String
    End Class

    Public Class GeoRegisteredCountry
        Public Property geoname_id As Integer
        Public Property iso_code As String
        Public Property names As Dictionary(Of String, String)
    End Class
End Namespace
