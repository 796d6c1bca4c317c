' Stand-in for the Hardcodet.NotifyIcon.Wpf package (a WPF icon in the Windows notification area),
' used where that package is not served (non-Windows builds). It keeps the icon and tooltip and
' writes each balloon to the trace output: there is no notification area to show them in.
Imports System.Windows.Markup
Imports System.Windows.Media

<Assembly: XmlnsDefinition("http://www.hardcodet.net/taskbar", "Hardcodet.Wpf.TaskbarNotification")>

Public Enum BalloonIcon
    None
    Info
    Warning
    [Error]
End Enum

Public Class TaskbarIcon
    Inherits FrameworkElement

    Public Shared ReadOnly IconSourceProperty As DependencyProperty = DependencyProperty.Register("IconSource", GetType(ImageSource), GetType(TaskbarIcon), New PropertyMetadata(Nothing))
    Public Shared ReadOnly ToolTipTextProperty As DependencyProperty = DependencyProperty.Register("ToolTipText", GetType(String), GetType(TaskbarIcon), New PropertyMetadata(""))

    Public Property IconSource As ImageSource
        Get
            Return GetValue(IconSourceProperty)
        End Get
        Set(value As ImageSource)
            SetValue(IconSourceProperty, value)
        End Set
    End Property

    Public Property ToolTipText As String
        Get
            Return GetValue(ToolTipTextProperty)
        End Get
        Set(value As String)
            SetValue(ToolTipTextProperty, value)
        End Set
    End Property

    Public Sub ShowBalloonTip(title As String, message As String, symbol As BalloonIcon)
        Diagnostics.Trace.WriteLine(symbol.ToString & ": " & title & " - " & message)
    End Sub
End Class
