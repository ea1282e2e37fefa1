' Stand-in for Hardcodet.NotifyIcon.Wpf (not served): the tray icon as a plain element. It keeps its
' tooltip and context menu; it puts no icon in the notification area, and a balloon tip only goes to
' the debug log.
Imports System.Windows

<Assembly: System.Windows.Markup.XmlnsDefinition("http://www.hardcodet.net/taskbar", "Hardcodet.Wpf.TaskbarNotification")>

Namespace Global.Hardcodet.Wpf.TaskbarNotification

  Partial Public Class TaskbarIcon
    Inherits FrameworkElement
    Implements IDisposable

    Public Property ToolTipText As String

    Public Sub ShowBalloonTip(title As String, message As String, symbol As BalloonIcon)
      GaldeLio.Common6.DebugCode.Append($"Tray balloon ({symbol}) {title}: {message}", GaldeLio.Common6.DebugMode.Normal, GaldeLio.Common6.DebugIndent.None)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      Visibility = Visibility.Collapsed
    End Sub

  End Class

End Namespace
