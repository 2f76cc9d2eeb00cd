' Compile stand-in for MaterialDesignThemes (Card, PackIcon with the PackIconKind members used, DialogHost,
' TimePicker), so the WPF program compiles where the package is not used; only the members its code and XAML
' use. Compile only, not the real library.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

<Assembly: System.Windows.Markup.XmlnsDefinition("http://materialdesigninxaml.net/winfx/xaml/themes", "MaterialDesignThemes.Wpf")>

Namespace MaterialDesignThemes.Wpf
    ''' <summary>
    ''' Imitates MaterialDesignThemes controls as bare WPF controls without templates, so Card,
    ''' PackIcon, DialogHost and TimePicker draw none of the real visuals, and PackIconKind keeps
    ''' only 41 members.
    ''' </summary>
    Public Class Card
        Inherits ContentControl
    End Class

    Public Enum PackIconKind
        Account
        AccountBoxMultiple
        AccountSwitch
        AliensOutline
        ArrowDownBoldCircleOutline
        ArrowLeftRightBoldOutline
        ArrowUpBold
        ArrowUpBoldCircleOutline
        ArrowUpBoldOutline
        BriefcaseProcessing
        CalendarClock
        Check
        CheckCircle
        CircleSlice3
        ClipboardArrowLeftOutline
        ClockCheck
        CloudAlert
        CloudCheck
        CloudCheckOutline
        CloudDownload
        CloudDownloadOutline
        CloudOutline
        CloudRefresh
        CloudSync
        CloudSyncOutline
        CloudUpload
        CloudUploadOutline
        Cogs
        DatabaseArrowUpOutline
        DatabaseCogOutline
        DatabaseSync
        Download
        FileUploadOutline
        GoogleCirclesCommunities
        LoadingIndicator
        PendingOutline
        Rocket
        Sync
        TransitConnectionVariant
        Update
        Upload
    End Enum

    Public Class PackIcon
        Inherits Control

        Public Shared ReadOnly KindProperty As DependencyProperty = DependencyProperty.Register("Kind", GetType(PackIconKind), GetType(PackIcon), New PropertyMetadata())
        Public Property Kind As PackIconKind
            Get
                Return DirectCast(GetValue(KindProperty), PackIconKind)
            End Get
            Set(value As PackIconKind)
                SetValue(KindProperty, value)
            End Set
        End Property
    End Class

    Public Class DialogHost
        Inherits ContentControl

        ''' <summary>
        ''' No CommandBinding handles this command here, so buttons bound to it stay disabled, where
        ''' the real DialogHost closes its dialog.
        ''' </summary>
        Public Shared ReadOnly CloseDialogCommand As New RoutedCommand()

        Public Shared ReadOnly IsOpenProperty As DependencyProperty = DependencyProperty.Register("IsOpen", GetType(Boolean), GetType(DialogHost), New PropertyMetadata(False))
        Public Property IsOpen As Boolean
            Get
                Return CBool(GetValue(IsOpenProperty))
            End Get
            Set(value As Boolean)
                SetValue(IsOpenProperty, value)
            End Set
        End Property

        Public Shared ReadOnly DialogContentProperty As DependencyProperty = DependencyProperty.Register("DialogContent", GetType(Object), GetType(DialogHost), New PropertyMetadata(Nothing))
        Public Property DialogContent As Object
            Get
                Return GetValue(DialogContentProperty)
            End Get
            Set(value As Object)
                SetValue(DialogContentProperty, value)
            End Set
        End Property
    End Class

    Public Class TimePicker
        Inherits Control

        Public Shared ReadOnly SelectedTimeProperty As DependencyProperty = DependencyProperty.Register("SelectedTime", GetType(Date?), GetType(TimePicker), New PropertyMetadata(Nothing))
        Public Property SelectedTime As Date?
            Get
                Return DirectCast(GetValue(SelectedTimeProperty), Date?)
            End Get
            Set(value As Date?)
                SetValue(SelectedTimeProperty, value)
            End Set
        End Property
    End Class
End Namespace
