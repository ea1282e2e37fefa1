' Stand-in for Telerik UI for WPF (not served): the controls of Telerik.Windows.Controls.Input.dll
' that OCP uses, each the nearest WPF control.
Imports System.Windows
Imports System.Windows.Controls

Namespace Global.Telerik.Windows.Controls

  Partial Public Class RadComboBox
    Inherits ComboBox
  End Class

End Namespace
