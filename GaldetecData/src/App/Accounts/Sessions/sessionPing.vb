' Holds session status values with no logic; unset, expired reads False and the Integer fields
' read 0.
Namespace App.Accounts.Sessions
    Public Class sessionPing
        Public Property sid As String
        Public Property expired As Boolean
        Public Property expires As Integer
        Public Property sessionAge As Integer
        Public Property sessionError As String
    End Class

End Namespace
