Imports MahApps.Metro.Controls
Imports System.Net.Http
Imports galdetecData
Imports MaterialDesignThemes.Wpf
Imports Newtonsoft.Json
Imports Xceed.Wpf.Toolkit
Imports LordeVo.Enums
Imports LordeVo.UI
Imports System.Data.SqlClient
Imports System.Windows.Threading
Imports System.Windows

Namespace LordeVo
Partial Public Class MainWindow
    Inherits MetroWindow

    REM Account card

    REM Contact card

    REM Customer card

    REM Employee card

    REM Vendor card

    REM Item card

    REM Class card

End Class
End Namespace
