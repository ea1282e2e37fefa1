' Stand-in for Telerik UI for WPF (not served): the controls of Telerik.Windows.Controls.Navigation.dll
' (and the ribbon) that OCP uses, each the nearest WPF control.
Imports System.Windows
Imports System.Windows.Controls

Namespace Global.Telerik.Windows.Controls

  Partial Public Class RadTabControl
    Inherits TabControl
  End Class

End Namespace
