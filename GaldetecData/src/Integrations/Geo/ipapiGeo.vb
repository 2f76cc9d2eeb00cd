' Plain data holders for one geolocation lookup of an IP address. The root class carries the
' address, place names and coordinates, and nests one object each for location details, time zone,
' currency, connection and security flags. None of the classes has logic. The nested objects and
' lists stay Nothing until something assigns them, so readers must check them before
' dereferencing.
Namespace Integrations.Geo
    Public Class ipapiGeo
        Public Property ip As String
        Public Property hostname As String
        Public Property type As String
        Public Property continent_code As String
        Public Property continent_name As String
        Public Property country_code As String
        Public Property country_name As String
        Public Property region_code As String
        Public Property region_name As String
        Public Property city As String
        Public Property zip As String
        ''' <summary>
        ''' Value-type coordinates default to 0 rather than Nothing when unset, so an absent
        ''' position reads as 0, 0.
        ''' </summary>
        Public Property latitude As Double
        Public Property longitude As Double
        Public Property location As geoLocation
        Public Property time_zone As geoTimezone
        Public Property currency As geoCurrency
        Public Property connection As geoConnection
        Public Property security As geoSecurity
    End Class
    Public Class geoLocation
        Public Property geoname_id As Integer
        Public Property capital As String
        ''' <summary>
        ''' May be Nothing as well as empty, and callers iterating it need to handle both.
        ''' </summary>
        Public Property languages As List(Of geoLanguage)
        Public Property country_flag As String
        Public Property country_flag_emoji As String
        Public Property country_flag_emoji_unicode As String
        Public Property calling_code As String
        Public Property is_eu As Boolean
    End Class
    Public Class geoLanguage
        Public Property code As String
        Public Property name As String
        Public Property native As String
    End Class
    Public Class geoTimezone
        Public Property id As String
        ''' <summary>
        ''' Left unset, this holds DateTime.MinValue rather than Nothing.
        ''' </summary>
        Public Property current_time As DateTime
        Public Property gmt_offset As Double
        Public Property code As String
        Public Property is_daylight_saving As Boolean
    End Class
    Public Class geoCurrency
        Public Property code As String
        Public Property name As String
        Public Property plural As String

        Public Property symbol As String
        Public Property symbol_native As String
    End Class
    Public Class geoConnection
        Public Property asn As String
        Public Property isp As String
    End Class
    Public Class geoSecurity
        Public Property is_proxy As Boolean
        Public Property proxy_type As String
        Public Property is_crawler As Boolean
        Public Property crawler_name As String
        Public Property crawler_type As String
        Public Property is_tor As Boolean
        Public Property threat_level As String
        ''' <summary>
        ''' Like languages, this list can be Nothing or empty, and a caller sees the two as
        ''' distinct.
        ''' </summary>
        Public Property threat_types As List(Of String)
    End Class
End Namespace
