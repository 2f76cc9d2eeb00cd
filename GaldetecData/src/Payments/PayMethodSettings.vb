Namespace Payments
	Public Class PayMethodSettings


		''' <summary>
		''' Property initializers run before this body, so cardTypes, cardTypesSupported, both
		''' authentications and brand are never Nothing on a new instance.
		''' </summary>
		Public Sub New()

		End Sub

		'non-editable fields for reference
		Public Property payTypeId As Integer
		Public Property paymentType As galdetecPaymentGatewayType
		Public Property paymentTypeName As String
		Public Property paymentTypeReal As String
		Public Property hasTestMode As Boolean
		Public Property testMode As Boolean
		Public Property type As String
		Public Property isCreditCard As Boolean
		Public Property multipleCardQBAccounts As Boolean
		Public Property cardTypes As New List(Of PaymentGatewaySupportedCard)
		Public Property cardTypesSupported As New List(Of PaymentGatewayCardType)

		''' <summary>
		''' Production and test credentials are kept in separate objects; filling one leaves the
		''' other untouched.
		''' </summary>
		Public Property prodGatewayAuthentication As New GatewayAuthentication
		Public Property testGatewayAuthentication As New GatewayAuthentication

		'payment method brand info- with logo and links for docs...
		Public Property documentationLinkLabel As String
		Public Property documentationLink As String
		Public Property brand As New PaymentGatewayBrand
		Public Property logoFontClass As String
		Public Property logoImagePath As String
		Public Property brandLogoImagePath As String


		'pages/links for admin, processing, show options.
		Public Property adminPage As String
		Public Property processingPage As String
		Public Property optionsTable As String

		'ref field to point back to a specific payment options line.
		Public Property refLabel As String
		Public Property isActiveType As Boolean
		Public Property payMethodLabel As String
		Public Property payMethodDesc As String


		Public Property accountingPaymentMethodId As String

		Public Property accountingDepositAccountId As String
		Public Property accountingARAccountId As String

		'** payment gateway fees **
		Public Property hasGatewayFee As Boolean

		Public Property recordGatewayFee As Boolean
		Public Property gatewayFeeLedgerAccountId As String
		Public Property gatewayFeeVendorId As String
		Public Property gatewayFeeExpenseAccountId As String

		'** Limits to this pay method **
		Public Property minAmount As Decimal = 0
		Public Property maxAmount As Decimal = 0
		Public Property availToCustomers As Boolean
		Public Property availToStaff As Boolean

		'notifications/warnings
		Public Property sendNotification As Boolean
		Public Property notificationEmail As String
		Public Property additionalHtml As String


		'** track if this transType supports a 'transaction fee' **
		Public Property transFeeSupported As Boolean


		'** Adding a Transaction Fee Option, Not Gateway, just simple income to the school. **
		Public Property transFeeEnabled As Boolean
		Public Property transFeeType As String
		Public Property transFeeQBAccountId As String
		Public Property transFeeDisplayName As String
		''' <summary>
		''' Fixed amount and percent are stored separately; nothing here combines them or checks
		''' them against transFeeType.
		''' </summary>
		Public Property transFeeFixedAmount As Decimal
		Public Property transFeePercent As Decimal

		'** Trans Terms **
		Public Property hasPayTerms As Boolean = False
		Public Property requireApproveTerms As Boolean
		Public Property payTermsHtml As String
		Public Property isActive As Boolean


	End Class
End Namespace
