' Stand-in for Hardcodet.NotifyIcon.Wpf (not served): the balloon tip symbols.
Namespace Global.Hardcodet.Wpf.TaskbarNotification

  Public Enum BalloonIcon
    None
    Info
    Warning
    [Error]
  End Enum

End Namespace
