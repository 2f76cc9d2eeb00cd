' Holds an entity name and Id pair, with no other data or behaviour.
Namespace Integrations.Accounting.QBO.WebHooks
Public Class DeletedEntitiy
    Public Property entityName As String
    Public Property Id As String
End Class

End Namespace
