Imports System.Windows
Imports System.Windows.Threading
Imports galdetecData.ADO.Data
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports Newtonsoft.Json.Linq
Imports galdetecData.dbConnector
Imports galdetecData.ConfigProvider
Imports LordeVo
Imports System.Timers
Imports System.Net.Mail
Imports System.CodeDom
Imports System.ComponentModel.ComponentResourceManager
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Namespace LordeVo
Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow


#Region "Client Data Synchronizer"

#End Region

#Region "Payment Data Synchronizer"

#End Region

#Region "Transaction Type"

#End Region

#Region "Tax Code"

#End Region

#Region "Item"

#End Region

#Region "Special Sales"

#End Region

#Region "Order"

#End Region

End Class

End Namespace
