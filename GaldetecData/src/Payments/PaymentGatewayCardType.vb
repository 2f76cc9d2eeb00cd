' Describes one card type with its display description and logo path, as listed by
' PayMethodSettings.cardTypesSupported.
Namespace Payments
	Public Class PaymentGatewayCardType

		Public Property cardType As galdetecCardType
		Public Property description As String
		Public Property logo_path As String

	End Class
End Namespace
