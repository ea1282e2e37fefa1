' Stand-in for GaldeLio.Common6.UI's value converters (GaldeLio library).

''' <summary>An enum value's description text: HelperWpf's EnumDescriptionConverter under the name the
''' Common6.UI XAML namespace uses.</summary>
Partial Public Class EnumerationConverter
  Inherits Global.HelperWpf.EnumDescriptionConverter
End Class
