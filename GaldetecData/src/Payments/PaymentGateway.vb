' Describes one payment gateway as a plain data object. It carries the gateway's type enums and
' feature flags (storage, test mode, currency, page style, authentication, gateway fee) and its
' authentication schema. It also holds display details such as documentation and logo labels, plus
' nested brand, supported-card-type and settings objects.
Imports Galdetec.enums

Namespace Payments
Public Class PaymentGateway
    Public Property payTypeId As GALDETECPaymentType 'int not null references payTypes(recId),
    Public Property paymentType As GALDETECPaymentGatewayType 'int not null references payTypes(recId),
    Public Property paymentTypeReal As String
    Public Property paymentTypeName As String
    ''' <summary>
    ''' The As New initializers create the brand, the card-type list and the settings object when
    ''' the gateway is constructed. Those members start non-null and the list starts empty, while
    ''' the other reference-type properties start as Nothing.
    ''' </summary>
    Public Property brand As New PaymentGatewayBrand
    Public Property cardTypesSupported As New List(Of PaymentGatewayCardType)
    Public Property multipleCardQBAccounts As Boolean
    Public Property hasStorage As Boolean
    Public Property hasTestMode As Boolean
    Public Property hasCurrency As Boolean
    Public Property hasPageStyle As Boolean
    Public Property hasAuthentication As Boolean
    Public Property gatewayAuthSchema As GALDETECGatewayAuthSchema
    Public Property documentationLinkLabel As String
    Public Property documentationLink As String
    Public Property logoFontClass As String
    Public Property logoImagePath As String
    Public Property refLabel As String
    Public Property isActive As Boolean
    Public Property hasGatewayFee As Boolean

    Public Property paymentGatewaySettings As New PaymentGatewaySettings
End Class

End Namespace
