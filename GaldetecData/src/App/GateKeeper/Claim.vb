' Holds one token claim as a mutable property bag: identity, issue timing, revocation and
' consumption state, display data about a target user, and an error message. It has no methods or
' validation, so nothing here keeps flags such as expired, revoked or consumed consistent with
' their matching dates.
Namespace App.GateKeeper
Public Class Claim
    Public Property jti As String
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, unlike the other String properties.
    ''' </summary>
    Public Property reissuedToken As String = ""
    ''' <summary>
    ''' Nullable, so it can hold Nothing, whereas plain Integer fields such as createDate read 0
    ''' when unset.
    ''' </summary>
    Public Property accountId As Integer?
    Public Property customerId As String

    Public Property userRecId As Integer?
    Public Property userTypeId As Integer?

    Public Property errorMessage As String
    Public Property targetFirstName As String
    Public Property targetLastName As String
    Public Property targetEmailMasked As String
    Public Property userHasTrustedBrowserToken As Boolean
    Public Property targetUser As String
    Public Property targetUserProfilePhotoURL As String

    ''' <summary>
    ''' The brackets escape the VB keyword Sub so the property can be named sub.
    ''' </summary>
    Public Property [sub] As String
    Public Property deepLink As String

    Public Property createDate As Integer
    Public Property ttl As Integer
    Public Property expireDate As Integer
    Public Property expired As Boolean

    Public Property consumeMethod As String

    Public Property revoked As Boolean
    Public Property revokeDate As Integer
    Public Property revokedByid As Integer?
    Public Property revokedByName As String
    ''' <summary>
    ''' consumeDate can be Nothing, but revokeDate is a plain Integer and reads 0 when unset.
    ''' </summary>
    Public Property consumeDate As Integer?
    Public Property consumed As Boolean
    Public Property isRefresh As Boolean
    Public Property orig_jti As String
    Public Property consumerIP As String

    Public Property claimConsumerData As UserAgentData
End Class
End Namespace
