Imports System.Windows.Controls
Imports System.Windows.Threading
Imports Dragablz
Imports galdetecData
Imports MaterialDesignThemes.Wpf
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports Newtonsoft.Json.Linq

Namespace LordeVo
Partial Public Class MainWindow
    Inherits MetroWindow

End Class
End Namespace
