''' <summary>
''' Holds one postal address with up to three street lines, city, state, postal code, country and a
''' primary-address flag.
''' </summary>
Public Class Address
    Public Property address1 As String
    Public Property address2 As String
    Public Property address3 As String
    Public Property city As String
    Public Property state As String
    Public Property postalCode As String
    Public Property country As String
    Public Property isPrimary As Boolean
End Class
