' Stores the payee name, address parts, a default check number and a check color as plain strings
' on a PayMethodSettings subclass.
Namespace Integrations.Payments.Galdetec.CheckDrafts
    Public Class Settings
        Inherits Global.Galdetec.Data.Payments.PayMethodSettings

        Public Property payeeName As String      'This will identify the payee name for checks that are created
        Public Property payeeAddress1 As String
        Public Property payeeAddress2 As String
        Public Property payeeCity As String
        Public Property payeeState As String
        Public Property payeePostalCode As String
        ''' <summary>
        ''' Held as a String, so no numeric range or format is enforced.
        ''' </summary>
        Public Property defaultCheckNumber As String
        Public Property checkColor As String

    End Class
End Namespace
