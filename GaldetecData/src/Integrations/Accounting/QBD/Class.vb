' Plain data record for a hierarchical entry, linked to its parent through parentId and carrying a
' sublevel depth.
Namespace Integrations.Accounting.QBD
''' <summary>
''' The brackets let the reserved word Class serve as the type name.
''' </summary>
Public Class [Class]
    Public Property id As String
    Public Property editSequence As String
    Public Property timeCreated As Date
    Public Property timeModified As Date
    Public Property isActive As Boolean
    Public Property parentId As String
    Public Property sublevel As Integer
    Public Property className As String
    Public Property fullname As String
    ''' <summary>
    ''' changed and added are plain flags, and no logic here sets them.
    ''' </summary>
    Public Property changed As Boolean
    Public Property added As Boolean
End Class
End Namespace
