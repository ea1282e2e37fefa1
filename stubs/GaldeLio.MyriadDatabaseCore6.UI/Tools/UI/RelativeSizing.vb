' Stand-in for GaldeLio.MyriadDatabaseCore6.Tools.UI's RelativeSizing (attached property): named
' widths size buttons alike.
Imports System.Windows.Controls

Namespace Global.GaldeLio.MyriadDatabaseCore6.Tools.UI
  Partial Public Class RelativeSizing

    Public Shared ReadOnly WidthProperty As DependencyProperty = DependencyProperty.RegisterAttached("Width", GetType(String), GetType(RelativeSizing),
      New PropertyMetadata(Nothing, Sub(d, e) If TypeOf d Is FrameworkElement AndAlso CStr(e.NewValue) = "LabelButtonWidth" Then DirectCast(d, FrameworkElement).MinWidth = 75))
    Public Shared Function GetWidth(d As DependencyObject) As String
      Return CStr(d.GetValue(WidthProperty))
    End Function
    Public Shared Sub SetWidth(d As DependencyObject, value As String)
      d.SetValue(WidthProperty, value)
    End Sub

  End Class
End Namespace
