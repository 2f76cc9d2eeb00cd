Namespace Integrations.Payments.PayPal.Standard
    ''' <summary>
    ''' Extends the inherited pay method settings with three string properties, each Nothing until
    ''' assigned.
    ''' </summary>
    Public Class Settings
        Inherits Global.Galdetec.Data.Payments.PayMethodSettings

        Public Property payPalEmail As String
        Public Property pageStyle As String
        Public Property currency As String

    End Class
End Namespace
