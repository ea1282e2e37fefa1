' Stand-in for Telerik UI for WPF (not served): the controls of Telerik.Windows.Controls.dll that
' OCP uses, each the nearest WPF control.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

''' <summary>{telerik:RadSharedResource ResourceKey=...}: the application resource of that key, or no value.</summary>
<MarkupExtensionReturnType(GetType(Object))>
Partial Public Class RadSharedResource
  Inherits MarkupExtension

  Public Property ResourceKey As Object

  Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
    Return Application.Current?.TryFindResource(ResourceKey)
  End Function

End Class
