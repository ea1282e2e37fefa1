' Stand-in for Telerik's RadMenu items (Telerik is not served here): WPF menu items whose Click carries
' RadRoutedEventArgs.
Imports System.Windows
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")>

Namespace Global.Telerik.Windows.Controls
  Partial Public Class RadMenuItem
    Inherits System.Windows.Controls.MenuItem

    Public Shadows Event Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)

    Protected Overrides Sub OnClick()
      MyBase.OnClick()
      RaiseEvent Click(Me, New Telerik.Windows.RadRoutedEventArgs(System.Windows.Controls.MenuItem.ClickEvent, Me))
    End Sub
  End Class
End Namespace
