' Stand-in for Telerik UI for WPF (not served): the controls of Telerik.Windows.Controls.Navigation.dll
' (and the ribbon) that OCP uses, each the nearest WPF control.
Imports System.Windows
Imports System.Windows.Controls

Namespace Global.Telerik.Windows.Controls

  ''' <summary>A menu item whose Click is raised with Telerik's RadRoutedEventArgs.</summary>
  Partial Public Class RadMenuItem
    Inherits MenuItem

    Public Shadows Event Click(sender As Object, e As Global.Telerik.Windows.RadRoutedEventArgs)

    Protected Overrides Sub OnClick()
      MyBase.OnClick()
      RaiseEvent Click(Me, New Global.Telerik.Windows.RadRoutedEventArgs(MenuItem.ClickEvent, Me))
    End Sub

  End Class

End Namespace
