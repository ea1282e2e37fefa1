' Stand-in for Telerik's RadMenu and RadMenuItem: the WPF menu.
Partial Public Class RadMenu
  Inherits Global.System.Windows.Controls.Menu
End Class

Partial Public Class RadMenuItem
  Inherits Global.System.Windows.Controls.MenuItem
End Class
