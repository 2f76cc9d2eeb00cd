' Plain data classes for signing in and authorization: login input, a per-request authorization
' context with a session dictionary, a record of keyed channels, topic messages, two-factor
' request and reply shapes, boolean permission flags, and a token response. None of them holds
' logic. Only UserPermissions uses explicit backing fields. Each collection is created when its
' object is built, so callers can add to it without checking for Nothing.
Namespace App.Auth
Public Class UserLogin
    Public Property email As String
    Public Property password As String
    Public Property accountId As Integer
    Public Property portalUrl As String
    Public Property ssoToken As String
    Public Property sysToken As String
    Public Property gateKeeperToken As String
    Public Property timezone As String
    Public Property locale As String
    ''' <summary>
    ''' sessStore has an initializer, so a UserLogin that never sets it still carries a
    ''' session-store choice instead of the enum's zero value.
    ''' </summary>
    Public Property sessStore As ENSessionStore = ENSessionStore.redis
End Class

''' <summary>
''' isAuthorized starts False, since that is the Boolean default, and errorMessage starts as an
''' empty string. A new Context therefore reads as unauthorized with no message until code fills it
''' in.
''' </summary>
Public Class Context
    Public Property accountId As Integer
    Public Property userRecId As Integer
    Public Property userTypeId As Integer
    Public Property jti As String
    ''' <summary>
    ''' iat and ttl are Int32, the same type as Integer, so any value above 2,147,483,647 does not
    ''' fit.
    ''' </summary>
    Public Property iat As Int32
    Public Property ttl As Int32
    Public Property isAuthorized As Boolean
    Public Property errorMessage As String = ""
    ''' <summary>
    ''' Each Context gets its own session dictionary, so contexts never share session entries.
    ''' </summary>
    Public Property session As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
End Class


Public Class rt
    Property id As String
    Property accountId As Integer
    ''' <summary>
    ''' keys is created per instance. Add throws ArgumentException on a duplicate key, while
    ''' assigning through the indexer overwrites the existing channel.
    ''' </summary>
    Property keys As Dictionary(Of String, rtChannel) = New Dictionary(Of String, rtChannel)
    Property expires As Integer
    Property ttl As Integer
    ''' <summary>
    ''' The brackets are needed because Error is a Visual Basic keyword. Its empty-string default
    ''' lets callers test against "" without a Nothing check.
    ''' </summary>
    Property [error] As String = ""
End Class
Public Class rtChannel
    Property key As String
    Property identity As Boolean
    Property channelSecurityContext As String
End Class
Public Class msgPayload
    Property topic As String
    Property data As String
End Class
Public Class TwoFactorCode
    Property secret As String
    Property qrCodeImageData As String
End Class
Public Class TwoFactorConfirmation
    ''' <summary>
    ''' The list starts empty rather than Nothing, so a confirmation with no codes still serializes
    ''' and enumerates as an empty list.
    ''' </summary>
    Public Property manualCodeList As List(Of String) = New List(Of String)
End Class

Public Class TwoFactorVerifyRequest
    Property mode As String
    Property code As String
End Class
Public Class TwoFactorConfirmationRequest
    Property code As String
    Property secret As String
End Class

Public Class TwoFactorUserSettings
    ''' <summary>
    ''' Like TwoFactorConfirmation, this list starts empty, so has2FACode can be False while
    ''' manualCodeList is still a usable empty list.
    ''' </summary>
    Public Property manualCodeList As List(Of String) = New List(Of String)
    Public Property has2FACode As Boolean
End Class


''' <summary>
''' User privileges
''' </summary>
Public Class UserPermissions
#Region "Public Properties"
    ''' <summary>
    ''' Every flag is set to False explicitly, which matches the Boolean default, so a new
    ''' UserPermissions grants nothing until a setter turns a flag on.
    ''' </summary>
    Private _admin_access As Boolean = False
    Private _dru_access As Boolean = False
    Private _dru_admin As Boolean = False
    Private _customer_access As Boolean = False
    Private _employee_access As Boolean = False
    Private _vendor_access As Boolean = False
    Private _billing_access As Boolean = False
    Private _project_access As Boolean = False

    ''' <summary>
    ''' Does the user have admin access.
    ''' </summary>
    Public Property admin_access As Boolean
        Get
            ' Each getter and setter pair only reads or writes its own backing field, so no flag
            ' depends on any other.
            Return _admin_access
        End Get
        Set(value As Boolean)
            _admin_access = value
        End Set
    End Property
    ''' <summary>
    ''' Does the user have deployment tools access.
    ''' </summary>
    Public Property dru_access As Boolean
        Get
            Return _dru_access
        End Get
        Set(value As Boolean)
            _dru_access = value
        End Set
    End Property
    ''' <summary>
    ''' Does the user have deployment tools admin access.
    ''' </summary>
    Public Property dru_admin As Boolean
        Get
            ' Stored in _dru_admin, a field separate from _dru_access, so setting dru_admin does
            ' not turn on dru_access.
            Return _dru_admin
        End Get
        Set(value As Boolean)
            _dru_admin = value
        End Set
    End Property

    ''' <summary>
    ''' Does the user have customer center access.
    ''' </summary>
    Public Property customer_access As Boolean
        Get
            Return _customer_access
        End Get
        Set(value As Boolean)
            _customer_access = value
        End Set
    End Property
    ''' <summary>
    ''' Does the user have employee center access.
    ''' </summary>
    Public Property employee_access As Boolean
        Get
            Return _employee_access
        End Get
        Set(value As Boolean)
            _employee_access = value
        End Set
    End Property
    ''' <summary>
    ''' Does the user have vendor center access.
    ''' </summary>
    Public Property vendor_access As Boolean
        Get
            Return _vendor_access
        End Get
        Set(value As Boolean)
            _vendor_access = value
        End Set
    End Property

    ''' <summary>
    ''' Does the user have billing access.
    ''' </summary>
    Public Property billing_access As Boolean
        Get
            Return _billing_access
        End Get
        Set(value As Boolean)
            _billing_access = value
        End Set
    End Property
    ''' <summary>
    ''' Does the user have project access.
    ''' </summary>
    Public Property project_access As Boolean
        Get
            Return _project_access
        End Get
        Set(value As Boolean)
            _project_access = value
        End Set
    End Property
#End Region


End Class

Public Class oauth2Response
    ''' <summary>
    ''' The token strings default to empty and expires_in defaults to 0, so a response missing a
    ''' field reads as "" or 0 instead of Nothing.
    ''' </summary>
    Public Property access_token As String = ""
    Public Property refresh_token As String = ""
    Public Property token_type As String = ""
    Public Property expires_in As Integer
End Class
End Namespace
