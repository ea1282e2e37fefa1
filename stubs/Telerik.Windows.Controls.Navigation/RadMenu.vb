' Stand-in for Telerik's RadMenu items (Telerik is not served here): WPF menu items whose Click carries
' RadRoutedEventArgs.
Imports System.Windows
Imports System.Windows.Markup

Namespace Global.Telerik.Windows.Controls
  Partial Public Class RadMenu
    Inherits System.Windows.Controls.Menu
  End Class
End Namespace
