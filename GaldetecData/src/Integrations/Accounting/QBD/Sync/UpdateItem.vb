' Plain record pairing an id and tempID with an updateType and editSequence.
Namespace Integrations.Accounting.QBD.Sync
Public Class UpdateItem
    Public Property id As String
    Public Property tempID As String
    Public Property updateType As String
    Public Property editSequence As String
End Class
End Namespace
