' Compile stand-in for Dragablz (TabablzControl), so the WPF program compiles where the package is not used.
' Compile only, not the real library.
Imports System.Windows

<Assembly: System.Windows.Markup.XmlnsDefinition("http://dragablz.net/winfx/xaml/dragablz", "Dragablz")>

Namespace Dragablz
    Public Class TabablzControl
        Inherits System.Windows.Controls.TabControl
    End Class
End Namespace
