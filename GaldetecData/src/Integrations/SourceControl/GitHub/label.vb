' Plain container for one GitHub label's values, with no behavior of its own.
Namespace Integrations.SourceControl.GitHub
    Public Class label
        Public Property id As Integer
        Public Property node_id As String
        Public Property url As String
        Public Property name As String
        Public Property color As String
        ''' <summary>
        ''' Brackets let the reserved word Default serve as the property name.
        ''' </summary>
        Public Property [default] As Boolean
    End Class
End Namespace
