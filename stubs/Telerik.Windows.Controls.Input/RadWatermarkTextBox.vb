' Stand-in for Telerik's input controls (Telerik is not served here): WPF text boxes whose Value
' follows the text.
Imports System.Windows
Imports System.Windows.Markup

Namespace Global.Telerik.Windows.Controls
  Partial Public Class RadWatermarkTextBox
    Inherits System.Windows.Controls.TextBox
    Public Property WatermarkContent As Object
  End Class
End Namespace
