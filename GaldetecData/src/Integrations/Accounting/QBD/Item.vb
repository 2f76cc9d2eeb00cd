' Holds one item record as plain settable properties with no logic; nothing here keeps parentId
' and sublevel consistent with each other.
Namespace Integrations.Accounting.QBD
Public Class Item
    Public Property id As String
    Public Property editSequence As String
    Public Property timeCreated As DateTime
    Public Property timeModified As DateTime
    Public Property isActive As Boolean


    Public Property parentId As String
    Public Property sublevel As Integer
    ''' <summary>
    ''' itemType is Int16, unlike sublevel's Integer, so assigned values must fit in -32768 to
    ''' 32767.
    ''' </summary>
    Public Property itemType As Int16
    Public Property itemName As String
    Public Property itemDesc As String

    Public Property itemPrice As Double
    Public Property itemPercentage As Double

    Public Property umId As String

    Public Property taxRate As Double
    Public Property isTaxable As Boolean
    ''' <summary>
    ''' Both flags start False and are independent.
    ''' </summary>
    Public Property changed As Boolean
    Public Property added As Boolean
End Class
End Namespace
