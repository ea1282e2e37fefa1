' Stand-in for Telerik UI for WPF (not served): the controls of Telerik.Windows.Controls.dll that
' OCP uses, each the nearest WPF control.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

Partial Public Class RadButton
  Inherits Button
End Class
