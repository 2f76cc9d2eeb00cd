Imports MaterialDesignThemes.Wpf
Imports System.Windows.Threading
Imports galdetecData.dbConnector
Imports galdetecData.ConfigProvider
Imports LordeVo
Imports System.Timers
Imports System.Net.Mail
Imports galdetecData
Imports System.Windows.Media.Animation
Imports System.CodeDom
Imports System.ComponentModel.ComponentResourceManager
Imports Newtonsoft.Json
Imports Dragablz
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Namespace LordeVo
Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow

End Class
End Namespace
