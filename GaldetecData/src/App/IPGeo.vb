' Holds the result of looking up one IP address as a tree of plain data classes: IPGeo carries the
' address, host and place fields and owns one instance each of the location, time zone, currency,
' connection and security groups. None of these classes has logic; values are only set and read
' through auto-properties. Every nested group and both lists start as new, empty objects, so a
' freshly built IPGeo can be walked to any leaf without null checks unless a caller assigns
' Nothing to a group.
Namespace App
Public Class IPGeo
    Public Property ip As String
    Public Property hostname As String
    Public Property type As String
    Public Property continent_code As String
    Public Property continent_name As String
    Public Property country_code As String
    Public Property country_name As String
    Public Property country_tld As String
    Public Property region_code As String
    Public Property region_name As String
    Public Property district As String
    Public Property city As String
    Public Property zip As String
    ''' <summary>
    ''' Like longitude, this defaults to 0 when never set, which looks the same as a real coordinate
    ''' of 0.
    ''' </summary>
    Public Property latitude As Double
    Public Property longitude As Double
    ''' <summary>
    ''' The As New initializer runs for each IPGeo, so location.capital can be read at once and
    ''' simply holds Nothing.
    ''' </summary>
    Public Property location As New GeoLocation
    Public Property time_zone As New GeoTimezone
    Public Property currency As New GeoCurrency
    Public Property connection As New GeoConnection
    Public Property security As New GeoSecurity

End Class

Public Class GeoLocation
    Public Property geoname_id As Integer
    Public Property capital As String
    ''' <summary>
    ''' Starts as an empty list rather than Nothing, so a For Each over languages runs zero times
    ''' when none were added.
    ''' </summary>
    Public Property languages As New List(Of GeoLanguage)
    Public Property country_flag As String
    Public Property country_flag_emoji As String
    Public Property country_flag_emoji_unicode As String
    Public Property calling_code As String
    Public Property is_eu As Boolean
End Class

Public Class GeoLanguage
    Public Property code As String
    Public Property name As String
    Public Property native As String
End Class

Public Class GeoTimezone
    Public Property id As String
    Public Property current_time As Date
    Public Property current_time_unix As Integer
    Public Property gmt_offset As Double
    Public Property code As String
    Public Property is_daylight_saving As Boolean
    Public Property dst_savings As Double
End Class

Public Class GeoCurrency
    Public Property code As String
    Public Property name As String
    Public Property plural As String
    Public Property symbol As String
    Public Property symbol_native As String
End Class

Public Class GeoConnection
    Public Property asn As String
    Public Property isp As String
    Public Property organization As String
End Class

Public Class GeoSecurity
    Public Property is_proxy As Boolean
    Public Property proxy_type As String
    Public Property is_crawler As Boolean
    Public Property crawler_name As String
    Public Property crawler_type As String
    Public Property is_tor As Boolean
    Public Property threat_level As String
    ''' <summary>
    ''' Also starts empty, so Count is 0 rather than a null reference when no threat types are set.
    ''' </summary>
    Public Property threat_types As New List(Of String)
End Class
End Namespace
