' Gives the form its starting state when created and frees its designer components when disposed.
' The constructor sets every flag, message and update array before InitializeComponent, so these
' values are already in place while the designer code runs.
Imports System
Imports System.IO.IsolatedStorage
Imports System.Windows.Forms
Imports System.Threading
Imports System.Security
Imports System.Collections.Generic
Imports Newtonsoft.Json

Namespace AcctPortSrv
Partial Public Class Form1

    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        LogView = False
        blnReEnableAutoSync = False
        QBConnected = False
        Authenticated = False
        msgNewVersion = ""
        aClientSettings = New Dictionary(Of String, String)()
        ' VB array sizes are upper bounds, so String(3, 0) is 4 rows by 1 column and String(2, 0)
        ' is 3 by 1, giving customers and employees one extra row.
        arrCusUPD = New String(3, 0) {}
        arrActUPD = New String(2, 0) {}
        arrEmpUPD = New String(3, 0) {}
        arrVenUPD = New String(2, 0) {}
        arrItmUPD = New String(2, 0) {}
        arrClsUPD = New String(2, 0) {}
        arrPmdUPD = New String(2, 0) {}
        arrTrmUPD = New String(2, 0) {}
        arrTaxUPD = New String(2, 0) {}
        arrTimUPD = New String(2, 0) {}
        arrInvUPD = New String(2, 0) {}
        arrPayUPD = New String(2, 0) {}
        arrCrdUPD = New String(2, 0) {}
        arrPrjUPD = New String(2, 0) {}
        arrChkUPD = New String(2, 0) {}
        blnSingleItemSync = False

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only when disposing is True; the base call runs either way.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
#End Region

End Class
End Namespace
