' Compile stand-in for Extended.Wpf.Toolkit (MaskedTextBox), so the WPF program compiles where the package is not
' used. Compile only, not the real library.
Imports System.Windows

<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")>

Namespace Xceed.Wpf.Toolkit
    Public Class MaskedTextBox
        Inherits System.Windows.Controls.TextBox

        Public Shared ReadOnly MaskProperty As DependencyProperty = DependencyProperty.Register("Mask", GetType(String), GetType(MaskedTextBox), New PropertyMetadata(""))
        Public Property Mask As String
            Get
                Return DirectCast(GetValue(MaskProperty), String)
            End Get
            Set(value As String)
                SetValue(MaskProperty, value)
            End Set
        End Property
    End Class
End Namespace
