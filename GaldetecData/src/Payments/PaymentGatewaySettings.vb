Namespace Payments
    ''' <summary>
    ''' Settings for one payment option. After New, the card list and nested objects exist, while
    ''' every String property is still Nothing.
    ''' </summary>
    Public Class PaymentGatewaySettings

        Public Property isConfigured As Boolean

        '-- supported Gateway card brands
        Public Property cardTypes As List(Of paymentGatewaySupportedCard)

        '-- testMode
        Public Property testMode As Boolean

        '-- production gateway authentication
        Public Property prodGatewayAuthentication As GatewayAuthentication
        '-- test gateway authentication
        Public Property testGatewayAuthentication As GatewayAuthentication

        '-- check specific options for the payment gateway
        Public Property checkDraftOptions As CheckDraftOptions

        '-- pay method label
        Public Property payMethodLabel As String
        '-- pay method description
        Public Property payMethodDesc As String

        '-- designates if we track the pay method fees via a P&L expense
        Public Property recordGatewayFee As Boolean
        '-- ledger account for the gateway fee
        Public Property gatewayFeeLedgerAccountId As String
        '-- accounting system vendor for the gateway fee
        Public Property gatewayFeeVendorId As String
        '-- expense account for the gateway fee
        Public Property gatewayFeeExpenseAccountId As String

        '-- accounting PayMethod (cash, card, echeck, check) associated to this pay option
        Public Property accountingPaymentMethodId As String
        '-- accounting deposit account associated to this pay option
        Public Property accountingDepositAccountId As String
        '-- accounting ar account associated to this pay option
        Public Property accountingARAccountId As String

        '-- default currency
        Public Property currency As String
        '-- default pagestyle used for ASC reporting
        Public Property pageStyle As String
        '-- minumum pay amount per-transaction.
        Public Property minAmount As Decimal
        '-- maximum pay amount per-transaction.
        Public Property maxAmount As Decimal

        '-- customer accessible payment option
        Public Property availToCustomers As Boolean
        '-- staff accessible payment option
        Public Property availToStaff As Boolean

        '-- designates if we send a notification on the transaction
        Public Property sendNotification As Boolean
        '-- notification email address
        Public Property notificationEmail As String

        '-- The html to display on the payment page. This html is often provided by the gateway to display branding graphics
        Public Property additionalHtml As String

        ' transaction fees beyond the gateway fee
        Public Property transFeeEnabled As Boolean
        Public Property transFeeType As String
        Public Property transFeeQBAccountId As String
        Public Property transFeeDisplayName As String
        ''' <summary>
        ''' The fixed and percent fee parts are separate Decimal values, and Decimal keeps cent
        ''' amounts exact, unlike Double.
        ''' </summary>
        Public Property transFeeFixedAmount As Decimal
        Public Property transFeePercent As Decimal

        Public Property requireApproveTerms As Boolean
        Public Property payTermsHtml As String

        ''' <summary>
        ''' This is separate from isConfigured, so an option can be set up yet switched off.
        ''' </summary>
        Public Property isActive As Boolean

        ''' <summary>
        ''' Creating the nested objects here lets callers assign their members directly, such as
        ''' testGatewayAuthentication.username, without a Nothing check first.
        ''' </summary>
        Public Sub New()

            ' False is also the Boolean default; a new instance stays unconfigured until a caller
            ' sets it.
            isConfigured = False

            '-- default to zero
            minAmount = 0
            ' Both limits start at zero, the same as the Decimal default, so this changes no
            ' value.
            maxAmount = 0

            ' supported card(s)
            cardTypes = New List(Of paymentGatewaySupportedCard)

            '-- prodGatewayAuthentication
            prodGatewayAuthentication = New GatewayAuthentication()

            '-- testGatewayAuthentication
            testGatewayAuthentication = New GatewayAuthentication()

            ' checkDraftOptions
            checkDraftOptions = New CheckDraftOptions()

        End Sub

    End Class

    ''' <summary>
    ''' Pairs one card type with the accounting references used for that type.
    ''' </summary>
    Public Class paymentGatewaySupportedCard

        Public Property cardType As PaymentGatewayCardType
        ' payment method for the accounting system associated with the card type
        Public Property accountingPayMethodRef As String
        ' deposit account for the accounting system associated to the card type
        Public Property accountingDepositAccountRef As String

    End Class

    ''' <summary>
    ''' The check number is kept as a String, so leading zeros survive.
    ''' </summary>
    Public Class CheckDraftOptions
        Public Property payeeName As String
        Public Property payeeAddress1 As String
        Public Property payeeAddress2 As String
        Public Property payeeCity As String
        Public Property payeeState As String
        Public Property payeePostalCode As String
        Public Property defaultCheckNumber As String
        Public Property checkColor As String
    End Class

    ''' <summary>
    ''' Used for both live and test credentials; New creates a separate instance for each, so values
    ''' set on the test one do not alter the live one.
    ''' </summary>
    Public Class GatewayAuthentication
        Public Property username As String
        Public Property transkey As String
        Public Property password As String
        Public Property email As String
        Public Property paypalMerchantId As String
        Public Property signature As String
        Public Property secretKey As String
        Public Property publicKey As String
        Public Property sourceKey As String
        Public Property consumerKey As String
        Public Property oauthToken As String
        Public Property oauthTokenDate As Integer
        Public Property oauthTokenExpireDate As Integer
        Public Property oauthRefreshToken As String
        Public Property oauthRefreshTokenDate As Integer
        Public Property oauthRefreshTokenExpireDate As Integer
        Public Property pin As String
    End Class
End Namespace
