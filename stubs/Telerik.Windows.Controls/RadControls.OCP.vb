' Stand-in for Telerik UI for WPF (not served): the controls of Telerik.Windows.Controls.dll that
' OCP uses, each the nearest WPF control.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

Partial Public Class RadButton
  Inherits Button
End Class

Partial Public Class RadWatermarkTextBox
  Inherits TextBox
  Public Property WatermarkContent As Object
End Class

Partial Public Class RadListBox
  Inherits ListBox
End Class

''' <summary>A password box: the Password of the WPF PasswordBox it shows.</summary>
Partial Public Class RadPasswordBox
  Inherits ContentControl

  Private ReadOnly _Box As New PasswordBox

  Public Sub New()
    Content = _Box
  End Sub

  Public Property Password As String
    Get
      Return _Box.Password
    End Get
    Set(value As String)
      _Box.Password = If(value, "")
    End Set
  End Property

End Class

''' <summary>{telerik:RadSharedResource ResourceKey=...}: the application resource of that key, or no value.</summary>
<MarkupExtensionReturnType(GetType(Object))>
Partial Public Class RadSharedResource
  Inherits MarkupExtension

  Public Property ResourceKey As Object

  Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
    Return Application.Current?.TryFindResource(ResourceKey)
  End Function

End Class
