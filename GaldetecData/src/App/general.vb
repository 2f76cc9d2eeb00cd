' Holds data-only types shared across the app, with no logic beyond one constructor. UI groups
' branding, header and login-screen settings with account and host values. UserAgentData describes
' a caller's address, location, client and OS. MyPrincipal extends GenericPrincipal with account
' and user ids. Context carries a per-request account, token, host, mode flags, accumulated error
' text and name-to-value configuration dictionaries.
Imports System.Security.Principal
Namespace App
Public Class UI
    Public Property templatesUpdate As Integer
    Public Property accountingIntegration As String
    Public Property qboe As Boolean
    Public Property account_id As Integer
    Public Property app_host As String
    Public Property primary_app_host As String
    Public Property company_name As String
    Public Property header_bg_img As String
    Public Property header_company_visibility As String
    Public Property top_header_bgcolor As String
    Public Property s_th_bg_color As String
    Public Property pageTitle As String
    Public Property locale As String
    Public Property favIcon As String
    Public Property hasCustomFavIcon As Boolean
    Public Property header_bg_color As String
    Public Property header_font_color As String
    Public Property panel_header_bg_color As String
    Public Property panel_header_font_color As String
    Public Property table_header_bg_color As String
    Public Property table_header_font_color As String
    Public Property login_company_visibility As Boolean
    Public Property login_header_title As String
    Public Property login_bg_color As String
    Public Property login_font_color As String
    Public Property loginLogo As String
    Public Property loginHtml As String
    Public Property login_custom_css As String
    Public Property disable_customer_logins As Boolean
    Public Property disable_customer_logins_message As String

    Public Property allowCusReg As Boolean
    Public Property productId As Integer

    Public Property galdetecBranding As Boolean
    Public Property redir As String
End Class
Public Class UserAgentData
    Public Property ipaddress As String
    Public Property geoLoc As IPGeo
    ''' <summary>
    ''' clientInfo and osInfo start as new instances, so their members can be read on a fresh
    ''' UserAgentData without a Nothing check, whereas geoLoc has no initializer and stays Nothing
    ''' until assigned.
    ''' </summary>
    Public Property clientInfo As New UserAgentClientInfo()
    Public Property osInfo As New UserAgentOSInfo()
    Public Property device As String
    Public Property brand As String
    Public Property model As String
End Class
Public Class UserAgentClientInfo
    Public Property Name As String
    Public Property Type As String
    Public Property Version As String
End Class
Public Class UserAgentOSInfo
    Public Property Name As String
    Public Property Platform As String
    Public Property ShortName As String
    Public Property Version As String
End Class
Public Class MyPrincipal
    Inherits GenericPrincipal

    ''' <summary>
    ''' Identity and roles go straight to GenericPrincipal, whose IsInRole checks against this roles
    ''' array. The three ids below are not set here and stay 0 until assigned.
    ''' </summary>
    Public Sub New(ByVal identity As IIdentity, ByVal roles As String())
        MyBase.New(identity, roles)
    End Sub

    Public Property accountId As Integer
    Public Property userRecId As Integer
    Public Property userTypeId As Integer
End Class

Public Class Context
    Public Property accountId As Integer
    Public Property token As String
    Public Property appHost As String
    Public Property isSandbox As Boolean
    Public Property isDev As Boolean
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so text can be appended or its length read
    ''' without a null check.
    ''' </summary>
    Public Property errors As String = ""

    ''' <summary>
    ''' Neither dictionary has an initializer, so each is Nothing until a caller assigns one.
    ''' </summary>
    Public Property connectionStrings As Dictionary(Of String, String)
    Public Property AppSettings As Dictionary(Of String, String)

End Class
End Namespace
