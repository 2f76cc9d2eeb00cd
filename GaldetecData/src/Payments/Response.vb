' Holds the outcome of one payment attempt as plain settable properties: the gateway's identifiers
' and status text, the accounting step's status and messages, a warning, any legacy result values,
' and the Request that produced it.
Imports System.Dynamic
Namespace Payments

    Public Class Response
        Public Property payTypeId As Integer

        '** Doesn't apply to Credit Cards online payments.
        Public Property refnum As String

        '** Payment receipt value from the payment processing gateway.
        Public Property payDate As DateTime

        Public Property transId As String
        Public Property paymentId As String

        ''' <summary>
        ''' Starts at zero so a response with no provider fee reports none.
        ''' </summary>
        Public Property providerFeeAmount As Decimal = 0.0

        '** Legacy Record payments result.
        Public Property result As String

        Public Property gatewayId As String
        ''' <summary>
        ''' Status and message strings default to empty rather than Nothing, so a stage that never
        ''' ran reads as blank.
        ''' </summary>
        Public Property gatewayStatus As String = ""
        Public Property gatewayStatusMessage As String = ""
        Public Property gatewayErrorMessage As String = ""

        Public Property accountingStatus As String = ""
        Public Property accountingSuccessMessage As String = ""
        Public Property accountingErrorMessage As String = ""

        Public Property warningMessage As String = ""

        Public Property legacyRecordPaymentResults As New Dictionary(Of String, Object)
        ''' <summary>
        ''' A new instance always gets an empty Request here, while gatewayLog stays Nothing until
        ''' assigned.
        ''' </summary>
        Public Property paymentRequest As Request = New Request
        Public Property gatewayLog As GatewayLog
    End Class

End Namespace
