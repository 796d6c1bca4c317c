' Stand-in for the MaterialDesignThemes.Wpf package (MaterialDesignInXAML), used where that package
' is not served (non-Windows builds). It holds only the types and members GaldeNia names; it draws
' no themes or icons: styles come from the real package's theme dictionaries on Windows.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://materialdesigninxaml.net/winfx/xaml/themes", "MaterialDesignThemes.Wpf")>

''' <summary>
''' Shows its Content and, while IsOpen, its DialogContent on a layer above it.
''' </summary>
Public Class DialogHost
    Inherits ContentControl

    Public Shared ReadOnly IsOpenProperty As DependencyProperty = DependencyProperty.Register("IsOpen", GetType(Boolean), GetType(DialogHost), New PropertyMetadata(False))
    Public Shared ReadOnly DialogContentProperty As DependencyProperty = DependencyProperty.Register("DialogContent", GetType(Object), GetType(DialogHost), New PropertyMetadata(Nothing))

    Public Property IsOpen As Boolean
        Get
            Return GetValue(IsOpenProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsOpenProperty, value)
        End Set
    End Property

    Public Property DialogContent As Object
        Get
            Return GetValue(DialogContentProperty)
        End Get
        Set(value As Object)
            SetValue(DialogContentProperty, value)
        End Set
    End Property

    Public Sub New()
        Dim root As New FrameworkElementFactory(GetType(Grid))
        Dim content As New FrameworkElementFactory(GetType(ContentPresenter))
        root.AppendChild(content)
        Dim layer As New FrameworkElementFactory(GetType(Border))
        layer.SetValue(Border.BackgroundProperty, New Media.SolidColorBrush(Media.Color.FromArgb(128, 0, 0, 0)))
        layer.SetBinding(Border.VisibilityProperty, New Data.Binding("IsOpen") With {.RelativeSource = Data.RelativeSource.TemplatedParent, .Converter = New BooleanToVisibilityConverter()})
        Dim dialog As New FrameworkElementFactory(GetType(ContentPresenter))
        dialog.SetValue(ContentPresenter.HorizontalAlignmentProperty, HorizontalAlignment.Center)
        dialog.SetValue(ContentPresenter.VerticalAlignmentProperty, VerticalAlignment.Center)
        dialog.SetBinding(ContentPresenter.ContentProperty, New Data.Binding("DialogContent") With {.RelativeSource = Data.RelativeSource.TemplatedParent})
        layer.AppendChild(dialog)
        root.AppendChild(layer)
        Template = New ControlTemplate(GetType(DialogHost)) With {.VisualTree = root}
    End Sub
End Class

''' <summary>
''' Has no template or style of its own, so it shows as a plain ContentControl, where the package's
''' Card draws a raised, rounded surface.
''' </summary>
Public Class Card
    Inherits ContentControl
End Class

''' <summary>
''' Holds six kinds, where the package's enum lists thousands.
''' </summary>
Public Enum PackIconKind
    CheckNetwork
    CloseNetwork
    QuestionNetwork
    Lock
    LockOpenOutline
    Rocket
End Enum

''' <summary>
''' Stores Kind but has no template, so it draws nothing, unlike the package's PackIcon, which
''' renders the kind's vector path.
''' </summary>
Public Class PackIcon
    Inherits Control

    Public Shared ReadOnly KindProperty As DependencyProperty = DependencyProperty.Register("Kind", GetType(PackIconKind), GetType(PackIcon), New PropertyMetadata(PackIconKind.CheckNetwork))

    Public Property Kind As PackIconKind
        Get
            Return GetValue(KindProperty)
        End Get
        Set(value As PackIconKind)
            SetValue(KindProperty, value)
        End Set
    End Property
End Class

''' <summary>
''' Shows only the selected slide.
''' </summary>
Public Class Transitioner
    Inherits Selector

    Public Sub New()
        ItemsPanel = New ItemsPanelTemplate(New FrameworkElementFactory(GetType(Grid)))
    End Sub

    Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
        MyBase.OnSelectionChanged(e)
        ShowSelected()
    End Sub

    Protected Overrides Sub OnItemsChanged(e As Specialized.NotifyCollectionChangedEventArgs)
        MyBase.OnItemsChanged(e)
        ShowSelected()
    End Sub

    ''' <summary>
    ''' Switches slides by Visibility alone, with no animation, unlike the package's Transitioner,
    ''' which plays each slide's transition effects.
    ''' </summary>
    Private Sub ShowSelected()
        For Each slide As UIElement In Items
            slide.Visibility = If(slide Is SelectedItem, Visibility.Visible, Visibility.Collapsed)
        Next
    End Sub
End Class

Public Class TransitionerSlide
    Inherits ContentControl
End Class

Public NotInheritable Class ComboBoxAssist
    Public Shared ReadOnly ShowSelectedItemProperty As DependencyProperty = DependencyProperty.RegisterAttached("ShowSelectedItem", GetType(Boolean), GetType(ComboBoxAssist), New PropertyMetadata(False))

    Public Shared Function GetShowSelectedItem(element As DependencyObject) As Boolean
        Return element.GetValue(ShowSelectedItemProperty)
    End Function

    Public Shared Sub SetShowSelectedItem(element As DependencyObject, value As Boolean)
        element.SetValue(ShowSelectedItemProperty, value)
    End Sub
End Class

Public NotInheritable Class ButtonAssist
    Public Shared ReadOnly CornerRadiusProperty As DependencyProperty = DependencyProperty.RegisterAttached("CornerRadius", GetType(CornerRadius), GetType(ButtonAssist), New PropertyMetadata(New CornerRadius(2)))

    Public Shared Function GetCornerRadius(element As DependencyObject) As CornerRadius
        Return element.GetValue(CornerRadiusProperty)
    End Function

    Public Shared Sub SetCornerRadius(element As DependencyObject, value As CornerRadius)
        element.SetValue(CornerRadiusProperty, value)
    End Sub
End Class

Public NotInheritable Class HintAssist
    Public Shared ReadOnly HintProperty As DependencyProperty = DependencyProperty.RegisterAttached("Hint", GetType(Object), GetType(HintAssist), New PropertyMetadata(Nothing))

    Public Shared Function GetHint(element As DependencyObject) As Object
        Return element.GetValue(HintProperty)
    End Function

    Public Shared Sub SetHint(element As DependencyObject, value As Object)
        element.SetValue(HintProperty, value)
    End Sub
End Class
