Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

Public Class PhoneNumber

    ' New object needed to handle all the variations of data being trapped by the object
    Sub New()
    End Sub
    Sub New(phoneNumber As String, phoneType As ENnumberType)
        phone_number = phoneNumber
        Phone_number_type = phoneType
    End Sub
    Public Property phone_number As String
    ''' <summary>
    ''' The converter on the enum type makes every ENnumberType value serialize as its name,
    ''' e.g. "mobile" rather than 2.
    ''' </summary>
    <JsonConverter(GetType(StringEnumConverter))>
    Public Enum ENnumberType
        work
        personal
        mobile
        fax
        alternate
    End Enum
    Public Property Phone_number_type As ENnumberType
End Class
