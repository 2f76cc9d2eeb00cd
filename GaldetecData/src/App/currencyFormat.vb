' Holds six String settings with no parsing or checks; each is Nothing until assigned and is read
' exactly as given.
Imports System.Data.Common
Imports Galdetec.Data.App.Accounts.Locations
Imports Galdetec.Data.Constants.enums
Imports Intuit.Ipp.Data

Namespace App
    Public Class currencyFormat
        Public Property aDec As String
        Public Property aSep As String
        Public Property aSign As String
        Public Property dGroup As String
        Public Property mDec As String
        Public Property pSign As String
    End Class
End Namespace
