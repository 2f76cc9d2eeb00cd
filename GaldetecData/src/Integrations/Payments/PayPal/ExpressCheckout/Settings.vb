' Keeps account identifiers, API credentials, page style, currency and two account strings as
' plain properties on a PayMethodSettings subclass.
Namespace Integrations.Payments.PayPal.ExpressCheckout
    Public Class Settings
        Inherits Global.Galdetec.Data.Payments.PayMethodSettings

        Public Property payPalEmail As String
        Public Property payPalMerhcantId As String
        Public Property apiUsername As String
        Public Property apiPassword As String
        Public Property apiSignature As String
        ''' <summary>
        ''' This sb_ trio mirrors apiUsername, apiPassword and apiSignature.
        ''' </summary>
        Public Property sb_apiUsername As String
        Public Property sb_apiPassword As String
        Public Property sb_apiSignature As String
        Public Property pageStyle As String
        ''' <summary>
        ''' A free String, and no currency code is validated here.
        ''' </summary>
        Public Property currency As String
        Public Property payPalFeeAccount As String
        Public Property payPalVendorAccount As String

    End Class
End Namespace
