Imports System.Windows
' Stand-in for Hardcodet's WPF NotifyIcon (not served here): a tray icon element that holds its
' settings; there is no Windows tray here, so nothing is shown and a balloon only goes to the trace.
<Assembly: Markup.XmlnsDefinition("http://www.hardcodet.net/taskbar", "Hardcodet.Wpf.TaskbarNotification")>
Namespace Global.Hardcodet.Wpf.TaskbarNotification
  Public Enum BalloonIcon
    None
    Info
    Warning
    [Error]
  End Enum

  Partial Public Class TaskbarIcon
    Inherits FrameworkElement
    Implements IDisposable

    Public Shared ReadOnly IconSourceProperty As DependencyProperty = DependencyProperty.Register(NameOf(IconSource), GetType(Media.ImageSource), GetType(TaskbarIcon))
    Public Shared ReadOnly DoubleClickCommandProperty As DependencyProperty = DependencyProperty.Register(NameOf(DoubleClickCommand), GetType(Input.ICommand), GetType(TaskbarIcon))

    Public Property IconSource As Media.ImageSource
      Get
        Return CType(GetValue(IconSourceProperty), Media.ImageSource)
      End Get
      Set(value As Media.ImageSource)
        SetValue(IconSourceProperty, value)
      End Set
    End Property

    Public Property DoubleClickCommand As Input.ICommand
      Get
        Return CType(GetValue(DoubleClickCommandProperty), Input.ICommand)
      End Get
      Set(value As Input.ICommand)
        SetValue(DoubleClickCommandProperty, value)
      End Set
    End Property

    Public Property ToolTipText As String

    Public Sub ShowBalloonTip(title As String, message As String, symbol As BalloonIcon)
      Trace.WriteLine($"Tray balloon [{symbol}] {title}: {message}")
    End Sub

    Public Sub HideBalloonTip()
    End Sub

    Public Sub ResetBalloonCloseTimer()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
  End Class
End Namespace
