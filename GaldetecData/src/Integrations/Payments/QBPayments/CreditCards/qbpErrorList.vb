' Wraps a list of qbpError values behind one errors property.
Namespace Integrations.Payments.QBPayments.CreditCards
    Public Class qbpErrorList
        ''' <summary>
        ''' Starts as Nothing; errors returns it unchanged until set.
        ''' </summary>
        Private _errorList As List(Of qbpError)

        Public Property errors As List(Of qbpError)
            Get
                Return _errorList
            End Get
            Set(value As List(Of qbpError))
                _errorList = value
            End Set
        End Property
    End Class
End Namespace
