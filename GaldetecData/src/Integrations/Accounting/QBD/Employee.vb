' Holds one employee record as plain settable properties with no logic, validation or defaults of
' its own, so each value is whatever the caller assigns.
Namespace Integrations.Accounting.QBD
Public Class Employee
    Public Property id As String
    Public Property editSequence As String
    Public Property employeeName As String

    ''' <summary>
    ''' isActive is a non-nullable Boolean that starts False, so a new instance reads as inactive
    ''' until it is set.
    ''' </summary>
    Public Property isActive As Boolean
    Public Property Salutation As String
    Public Property firstName As String
    Public Property middleName As String
    Public Property lastName As String

    Public Property jobTitle As String

    Public Property printAs As String
    Public Property phone As String
    Public Property mobile As String
    Public Property altPhone As String
    Public Property fax As String
    Public Property email As String

    Public Property AccountNumber As String

    Public Property address1 As String
    Public Property address2 As String
    Public Property city As String
    Public Property state As String
    Public Property postalCode As String


    ''' <summary>
    ''' changed and added are independent flags that start False; nothing here sets them or stops
    ''' both from being True.
    ''' </summary>
    Public Property changed As Boolean
    Public Property added As Boolean
End Class
End Namespace
