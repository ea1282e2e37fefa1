' Stand-in for Telerik UI for WPF's RadMenu and RadMenuItem (Telerik is not served here): WPF's Menu
' and MenuItem, whose Click hands on Telerik's RadRoutedEventArgs.
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows

<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")>

Namespace Global.Telerik.Windows.Controls

  Partial Public Class RadMenu
    Inherits Menu
  End Class

  Partial Public Class RadMenuItem
    Inherits MenuItem

    Public Shadows Event Click As RadRoutedEventHandler

    Protected Overrides Sub OnClick()
      MyBase.OnClick()
      RaiseEvent Click(Me, New RadRoutedEventArgs(MenuItem.ClickEvent, Me))
    End Sub

  End Class

End Namespace
