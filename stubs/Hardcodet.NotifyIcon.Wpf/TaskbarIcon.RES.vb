' Stand-in for Hardcodet.NotifyIcon.Wpf's TaskbarIcon (not served here): an element in the window that
' carries the tray icon's tooltip, icon and menu; no icon is put in the notification area, and a
' balloon tip goes to the debug log.
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Media

<Assembly: XmlnsDefinition("http://www.hardcodet.net/taskbar", "Hardcodet.Wpf.TaskbarNotification")>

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

    Public Property ToolTipText As String
    Public Property IconSource As ImageSource

    Public Sub ShowBalloonTip(title As String, message As String, symbol As BalloonIcon)
      Trace.WriteLine($"Balloon tip ({symbol}) {title}: {message}")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      Visibility = Visibility.Collapsed
    End Sub

  End Class

End Namespace
