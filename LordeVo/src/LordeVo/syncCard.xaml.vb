' Presents one sync item as a self-contained card whose visible state is all held in dependency
' properties the host sets from code: icon and label, the last-sync, added, updates and QBMods
' figures, status text, spinner and progress bar. The card points its own DataContext at itself so
' its markup binds directly to those properties. User actions flow the other way: two private
' click handlers re-raise clicks as the public syncNowClick and btnSetLastSyncClick events, with
' the card as sender. The class holds no logic of its own beyond this plumbing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace LordeVo
Public Class syncCard
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
        ' Runs after InitializeComponent so the markup exists before bindings resolve against this
        ' instance. Because the card becomes its own DataContext, a binding that a parent places
        ' on one of these properties without an explicit Source or ElementName also resolves
        ' against the card, not the parent's data.
        DataContext = Me
    End Sub

    ''' <summary>
    ''' Every property below follows the same pattern: a static registration keyed by a name string
    ''' and owned by syncCard, plus a CLR wrapper. The registered name must match the wrapper's name
    ''' exactly for XAML and bindings to find it. The default here is Nothing, so an unset icon kind
    ''' reads back as Nothing.
    ''' </summary>
    Public Shared ReadOnly cardIconKindProperty As DependencyProperty = DependencyProperty.Register("cardIconKind", GetType(String), GetType(syncCard), New PropertyMetadata(Nothing))
    Public Property cardIconKind() As String
        Get
            ' GetValue returns the effective value, whichever of local value, binding, style or
            ' inheritance currently wins, not just what the setter last stored.
            Return DirectCast(GetValue(cardIconKindProperty), String)
        End Get
        Set(ByVal value As String)
            ' Bindings and XAML attribute assignments call SetValue directly and skip this
            ' wrapper, so extra logic placed in a setter here would not run for them. A
            ' PropertyChangedCallback in the metadata is where such logic would have to go.
            SetValue(cardIconKindProperty, value)
        End Set
    End Property

    Public Shared ReadOnly cardLabelProperty As DependencyProperty = DependencyProperty.Register("cardLabel", GetType(String), GetType(syncCard), New PropertyMetadata(Nothing))
    Public Property cardLabel() As String
        Get
            Return DirectCast(GetValue(cardLabelProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(cardLabelProperty, value)
        End Set
    End Property

    'Buttons
    'Last sync Button
    Public Shared ReadOnly btnLastSyncVisibilityProperty As DependencyProperty = DependencyProperty.Register("btnLastSyncVisibility", GetType(Visibility), GetType(syncCard), New PropertyMetadata(Nothing))
    ''' <summary>
    ''' Visibility.Hidden keeps an element's layout space while Collapsed removes it, so the value
    ''' passed in decides whether neighbouring parts of the card shift.
    ''' </summary>
    Public Property btnLastSyncVisibility() As Visibility
        Get
            Return DirectCast(GetValue(btnLastSyncVisibilityProperty), Visibility)
        End Get
        Set(ByVal value As Visibility)
            SetValue(btnLastSyncVisibilityProperty, value)
        End Set
    End Property

    Public Shared ReadOnly btnLastSyncEnabledProperty As DependencyProperty = DependencyProperty.Register("btnLastSyncEnabled", GetType(Boolean), GetType(syncCard), New PropertyMetadata(Nothing))
    ''' <summary>
    ''' Independent of btnLastSyncVisibility; setting one never changes the other.
    ''' </summary>
    Public Property btnLastSyncEnabled() As Boolean
        Get
            Return DirectCast(GetValue(btnLastSyncEnabledProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(btnLastSyncEnabledProperty, value)
        End Set
    End Property

    'Sync now Button
    Public Shared ReadOnly btnSyncNowEnabledProperty As DependencyProperty = DependencyProperty.Register("btnSyncNowEnabled", GetType(Boolean), GetType(syncCard), New PropertyMetadata(Nothing))
    Public Property btnSyncNowEnabled() As Boolean
        Get
            Return DirectCast(GetValue(btnSyncNowEnabledProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(btnSyncNowEnabledProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Declared with the RoutedEventHandler signature but as an ordinary CLR event, so it does not
    ''' bubble or tunnel through the element tree. A host must attach to this card instance with
    ''' Handles or AddHandler.
    ''' </summary>
    Event syncNowClick As RoutedEventHandler
    Private Sub onSyncNowClick(sender As Object, e As RoutedEventArgs)
        ' Raising with Me and a new RoutedEventArgs hides which inner element was clicked and
        ' drops the original arguments, so setting e.Handled in a subscriber has no effect on the
        ' original click.
        RaiseEvent syncNowClick(Me, New RoutedEventArgs)
    End Sub

    'Last sync display
    'Last sync label
    Public Shared ReadOnly labelLastSyncVisibilityProperty As DependencyProperty = DependencyProperty.Register("labelLastSyncVisibility", GetType(Visibility), GetType(syncCard), New PropertyMetadata(Nothing))
    Public Property labelLastSyncVisibility() As Visibility
        Get
            Return DirectCast(GetValue(labelLastSyncVisibilityProperty), Visibility)
        End Get
        Set(ByVal value As Visibility)
            SetValue(labelLastSyncVisibilityProperty, value)
        End Set
    End Property

    'value visibility
    Public Shared ReadOnly lastSyncDisplayVisibilityProperty As DependencyProperty = DependencyProperty.Register("lastSyncDisplayVisibility", GetType(Visibility), GetType(syncCard), New PropertyMetadata(Nothing))
    Public Property lastSyncDisplayVisibility() As Visibility
        Get
            Return DirectCast(GetValue(lastSyncDisplayVisibilityProperty), Visibility)
        End Get
        Set(ByVal value As Visibility)
            SetValue(lastSyncDisplayVisibilityProperty, value)
        End Set
    End Property

    'value
    Public Shared ReadOnly lastSyncDisplayValueProperty As DependencyProperty = DependencyProperty.Register("lastSyncDisplayValue", GetType(String), GetType(syncCard), New PropertyMetadata(Nothing))
    ''' <summary>
    ''' Holds ready-made text; the card itself does no date formatting or parsing of this string.
    ''' </summary>
    Public Property lastSyncDisplayValue() As String
        Get
            Return DirectCast(GetValue(lastSyncDisplayValueProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(lastSyncDisplayValueProperty, value)
        End Set
    End Property
    Event btnSetLastSyncClick As RoutedEventHandler
    Private Sub onBtnSetLastSyncClick(sender As Object, e As RoutedEventArgs)
        ' Same re-raise pattern as onSyncNowClick: subscribers get the card as sender and fresh
        ' event arguments.
        RaiseEvent btnSetLastSyncClick(Me, New RoutedEventArgs)
    End Sub
    'Added Value display
    'value visibility
    Public Shared ReadOnly addedValueVisibilityProperty As DependencyProperty = DependencyProperty.Register("addedValueVisibility", GetType(Visibility), GetType(syncCard), New PropertyMetadata(Nothing))
    Public Property addedValueVisibility() As Visibility
        Get
            Return DirectCast(GetValue(addedValueVisibilityProperty), Visibility)
        End Get
        Set(ByVal value As Visibility)
            SetValue(addedValueVisibilityProperty, value)
        End Set
    End Property

    'value
    Public Shared ReadOnly addedValueProperty As DependencyProperty = DependencyProperty.Register("addedValue", GetType(String), GetType(syncCard), New PropertyMetadata(Nothing))
    ''' <summary>
    ''' The added, updates and QBMods figures each come as a text value plus an independent
    ''' visibility. All are plain strings, so any counting or number formatting happens in the
    ''' caller.
    ''' </summary>
    Public Property addedValue() As String
        Get
            Return DirectCast(GetValue(addedValueProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(addedValueProperty, value)
        End Set
    End Property
    'Updates display
    'value visibility
    Public Shared ReadOnly updatesValueVisibilityProperty As DependencyProperty = DependencyProperty.Register("updatesValueVisibility", GetType(Visibility), GetType(syncCard), New PropertyMetadata(Nothing))
    Public Property updatesValueVisibility() As Visibility
        Get
            Return DirectCast(GetValue(updatesValueVisibilityProperty), Visibility)
        End Get
        Set(ByVal value As Visibility)
            SetValue(updatesValueVisibilityProperty, value)
        End Set
    End Property

    'value
    Public Shared ReadOnly updatesValueProperty As DependencyProperty = DependencyProperty.Register("updatesValue", GetType(String), GetType(syncCard), New PropertyMetadata(Nothing))
    Public Property updatesValue() As String
        Get
            Return DirectCast(GetValue(updatesValueProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(updatesValueProperty, value)
        End Set
    End Property
    'QBMods display
    'value visibility
    Public Shared ReadOnly qbModsValueVisibilityProperty As DependencyProperty = DependencyProperty.Register("qbModsValueVisibility", GetType(Visibility), GetType(syncCard), New PropertyMetadata(Nothing))
    Public Property qbModsValueVisibility() As Visibility
        Get
            Return DirectCast(GetValue(qbModsValueVisibilityProperty), Visibility)
        End Get
        Set(ByVal value As Visibility)
            SetValue(qbModsValueVisibilityProperty, value)
        End Set
    End Property

    'value
    Public Shared ReadOnly qbModsValueProperty As DependencyProperty = DependencyProperty.Register("qbModsValue", GetType(String), GetType(syncCard), New PropertyMetadata(Nothing))
    Public Property qbModsValue() As String
        Get
            Return DirectCast(GetValue(qbModsValueProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(qbModsValueProperty, value)
        End Set
    End Property

    'Sync cirle progress bar
    Public Shared ReadOnly circleSyncPrgVisibilityProperty As DependencyProperty = DependencyProperty.Register("circleSyncPrgVisibility", GetType(Visibility), GetType(syncCard), New PropertyMetadata(Nothing))
    ''' <summary>
    ''' Visibility is the only thing exposed for this indicator; nothing in this class starts, stops
    ''' or times it beyond showing or hiding it.
    ''' </summary>
    Public Property circleSyncPrgVisibility() As Visibility
        Get
            Return DirectCast(GetValue(circleSyncPrgVisibilityProperty), Visibility)
        End Get
        Set(ByVal value As Visibility)
            SetValue(circleSyncPrgVisibilityProperty, value)
        End Set
    End Property

    'Action icons
    Public Shared ReadOnly actionIconVisibilityProperty As DependencyProperty = DependencyProperty.Register("actionIconVisibility", GetType(Visibility), GetType(syncCard), New PropertyMetadata(Nothing))
    Public Property actionIconVisibility() As Visibility
        Get
            Return DirectCast(GetValue(actionIconVisibilityProperty), Visibility)
        End Get
        Set(ByVal value As Visibility)
            SetValue(actionIconVisibilityProperty, value)
        End Set
    End Property

    Public Shared ReadOnly actionIconKindProperty As DependencyProperty = DependencyProperty.Register("actionIconKind", GetType(String), GetType(syncCard), New PropertyMetadata(Nothing))
    Public Property actionIconKind() As String
        Get
            Return DirectCast(GetValue(actionIconKindProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(actionIconKindProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to Nothing like the other reference-typed properties, and WPF treats a null Brush
    ''' as no paint at all.
    ''' </summary>
    Public Shared ReadOnly actionIconForegroundProperty As DependencyProperty = DependencyProperty.Register("actionIconForeground", GetType(Brush), GetType(syncCard), New PropertyMetadata(Nothing))
    Public Property actionIconForeground() As Brush
        Get
            Return DirectCast(GetValue(actionIconForegroundProperty), Brush)
        End Get
        Set(ByVal value As Brush)
            SetValue(actionIconForegroundProperty, value)
        End Set
    End Property
    Public Shared ReadOnly procStatusTextVisibilityProperty As DependencyProperty = DependencyProperty.Register("procStatusTextVisibility", GetType(Visibility), GetType(syncCard), New PropertyMetadata(Nothing))
    Public Property procStatusTextVisibility() As Visibility
        Get
            Return DirectCast(GetValue(procStatusTextVisibilityProperty), Visibility)
        End Get
        Set(ByVal value As Visibility)
            SetValue(procStatusTextVisibilityProperty, value)
        End Set
    End Property

    Public Shared ReadOnly procStatusTextProperty As DependencyProperty = DependencyProperty.Register("procStatusText", GetType(String), GetType(syncCard), New PropertyMetadata(Nothing))
    ''' <summary>
    ''' The status text, its visibility and its brush are three independent properties. A caller
    ''' changing the message must set the colour separately if that should change too.
    ''' </summary>
    Public Property procStatusText() As String
        Get
            Return DirectCast(GetValue(procStatusTextProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(procStatusTextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly procStatusTextColorProperty As DependencyProperty = DependencyProperty.Register("procStatusTextColor", GetType(Brush), GetType(syncCard), New PropertyMetadata(Nothing))
    Public Property procStatusTextColor() As Brush
        Get
            Return DirectCast(GetValue(procStatusTextColorProperty), Brush)
        End Get
        Set(ByVal value As Brush)
            SetValue(procStatusTextColorProperty, value)
        End Set
    End Property
    'Progress Bar
    Public Shared ReadOnly pbarVisibilityProperty As DependencyProperty = DependencyProperty.Register("pbarVisibility", GetType(Visibility), GetType(syncCard), New PropertyMetadata(Nothing))
    Public Property pbarVisibility() As Visibility
        Get
            Return DirectCast(GetValue(pbarVisibilityProperty), Visibility)
        End Get
        Set(ByVal value As Visibility)
            SetValue(pbarVisibilityProperty, value)
        End Set
    End Property

    Public Shared ReadOnly pbarValueProperty As DependencyProperty = DependencyProperty.Register("pbarValue", GetType(String), GetType(syncCard), New PropertyMetadata(Nothing))
    ''' <summary>
    ''' Typed as String, not Double. Any conversion to a numeric progress happens outside this
    ''' class, and a non-numeric string is not rejected here.
    ''' </summary>
    Public Property pbarValue() As String
        Get
            Return DirectCast(GetValue(pbarValueProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(pbarValueProperty, value)
        End Set
    End Property

End Class
End Namespace
