' Stand-in for Telerik's RadMenu items (Telerik is not served here): WPF menu items whose Click carries
' RadRoutedEventArgs.
Imports System.Windows
Imports System.Windows.Markup

Namespace Global.Telerik.Windows.Controls
  Partial Public Class RadMenuSeparatorItem
    Inherits System.Windows.Controls.Separator
  End Class
End Namespace
