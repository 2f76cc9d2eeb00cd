Namespace App.GateKeeper
    ''' <summary>
    ''' Plain data holder with no logic or validation.
    ''' </summary>
    Public Class ClaimConsumerData
        ''' <summary>
        ''' Auto-property that stays Nothing until a caller assigns it.
        ''' </summary>
        Public Property browser As String

    End Class
End Namespace
