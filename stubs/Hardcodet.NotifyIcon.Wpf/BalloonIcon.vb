' Stand-in for Hardcodet.NotifyIcon.Wpf's BalloonIcon (not served here); the values are those of the
' Windows Forms ToolTipIcon the stand-in shows them with.
Namespace Global.Hardcodet.Wpf.TaskbarNotification
  Public Enum BalloonIcon
    None = 0
    Info = 1
    Warning = 2
    [Error] = 3
  End Enum
End Namespace
