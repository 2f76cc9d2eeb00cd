' Carries two auto-pay settings as flags that both start out false.
Namespace Customers.Automation
    Public Class AutoPayOptions

        Public Property enabled As Boolean = False
        Public Property customerCanCreate As Boolean = False

    End Class
End Namespace
