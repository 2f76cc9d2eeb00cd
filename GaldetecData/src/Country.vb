''' <summary>
''' Plain record pairing a country code with its country name.
''' </summary>
Public Class Country
    Public Property countryCode As String
    Public Property country As String

End Class
