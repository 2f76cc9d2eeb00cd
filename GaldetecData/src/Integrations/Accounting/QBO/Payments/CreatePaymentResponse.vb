Namespace Integrations.Accounting.QBO.Payments
''' <summary>
''' Names are used as the serialized keys exactly as written.
''' </summary>
Public Class CreatePaymentResponse
    Public Property paymentId As String
    ''' <summary>
    ''' Intended to be an error message string, would likely come from a try-catch
    ''' </summary>
    Public Property errorMessage As String
End Class
End Namespace
