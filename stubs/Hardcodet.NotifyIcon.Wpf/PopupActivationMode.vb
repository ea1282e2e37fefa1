' Stand-in for Hardcodet's tray icon PopupActivationMode.
Namespace Global.Hardcodet.Wpf.TaskbarNotification

  Public Enum PopupActivationMode
    LeftClick
    RightClick
    LeftOrRightClick
  End Enum

End Namespace
