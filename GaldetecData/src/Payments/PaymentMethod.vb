' Holds one payment method record: its id, edit sequence, creation and modification times, active
' flag and name.
Namespace Payments
	Public Class PaymentMethod

		Public Property id As String
		Public Property editSequence As String
		Public Property timeCreated As Date
		Public Property timeModified As Date
		Public Property isActive As Boolean
		Public Property paymentMethodName As String

	End Class
End Namespace
