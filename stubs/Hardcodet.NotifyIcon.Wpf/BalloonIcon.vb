' Stand-in for Hardcodet's tray icon BalloonIcon.
Namespace Global.Hardcodet.Wpf.TaskbarNotification

  Public Enum BalloonIcon
    None
    Info
    Warning
    [Error]
  End Enum

End Namespace
