' Compile stand-in for MahApps.Metro (MetroWindow, its Flyouts, Flyout), so the WPF program compiles where the
' package is not used; only the members its code and XAML use. Compile only, not the real library.
Imports System.Windows
Imports System.Windows.Controls

<Assembly: System.Windows.Markup.XmlnsDefinition("http://metro.mahapps.com/winfx/xaml/controls", "MahApps.Metro.Controls")>

Namespace MahApps.Metro.Controls
    ''' <summary>
    ''' Imitates MahApps.Metro with plain WPF types: MetroWindow keeps the standard window frame and
    ''' never shows its Flyouts, and a Flyout only stores IsOpen and Position without sliding open.
    ''' </summary>
    Public Class MetroWindow
        Inherits Window

        Public Shared ReadOnly FlyoutsProperty As DependencyProperty = DependencyProperty.Register("Flyouts", GetType(FlyoutsControl), GetType(MetroWindow), New PropertyMetadata(Nothing))
        Public Property Flyouts As FlyoutsControl
            Get
                Return DirectCast(GetValue(FlyoutsProperty), FlyoutsControl)
            End Get
            Set(value As FlyoutsControl)
                SetValue(FlyoutsProperty, value)
            End Set
        End Property
    End Class

    Public Class FlyoutsControl
        Inherits ItemsControl
    End Class

    Public Enum Position
        Left
        Right
        Top
        Bottom
    End Enum

    Public Class Flyout
        Inherits HeaderedContentControl

        Public Shared ReadOnly IsOpenProperty As DependencyProperty = DependencyProperty.Register("IsOpen", GetType(Boolean), GetType(Flyout), New PropertyMetadata(False))
        Public Property IsOpen As Boolean
            Get
                Return CBool(GetValue(IsOpenProperty))
            End Get
            Set(value As Boolean)
                SetValue(IsOpenProperty, value)
            End Set
        End Property

        Public Shared ReadOnly PositionProperty As DependencyProperty = DependencyProperty.Register("Position", GetType(Position), GetType(Flyout), New PropertyMetadata(Position.Left))
        Public Property Position As Position
            Get
                Return DirectCast(GetValue(PositionProperty), Position)
            End Get
            Set(value As Position)
                SetValue(PositionProperty, value)
            End Set
        End Property
    End Class
End Namespace
