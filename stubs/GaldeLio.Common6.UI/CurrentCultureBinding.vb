' Stand-in for GaldeLio.Common6.UI's value converters (GaldeLio library).
Imports System.Globalization
Imports System.Windows.Data

''' <summary>{CurrentCultureBinding}: the XML language of the current culture.</summary>
Partial Public Class CurrentCultureBinding
  Inherits System.Windows.Markup.MarkupExtension

  Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
    Return System.Windows.Markup.XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.IetfLanguageTag)
  End Function

End Class
