' Defines a message envelope and two payload shapes as plain property classes with no behavior.
Imports System
Namespace App.Messaging
Public Class message
    Public Property id As String
    Public Property timestamp As Integer
    Public Property ttl As Integer
    Public Property channel As String
    Public Property msgType As String
    ''' <summary>
    ''' Typed as Object, so any value fits; readers must cast it, and nothing here ties msgType to
    ''' the payload's actual type.
    ''' </summary>
    Public Property payload As Object
End Class
End Namespace

Namespace App.Messaging.Payloads
    Public Class accountBillingUpdate
        Public Property message As Object
        Public Property accountId As Integer
    End Class

    Public Class billingEvent
        ''' <summary>
        ''' This is a String, while accountBillingUpdate.accountId is an Integer, so copying between
        ''' them needs a conversion.
        ''' </summary>
        Public Property accountId As String
        Public Property accountDesc As String
        Public Property eventType As String
        Public Property description As String
        Public Property failMessage As String
        Public Property amount As Decimal
        Public Property strAmount As String
    End Class
End Namespace
