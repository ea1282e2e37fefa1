' Stand-in for GaldeLio.Common6.UI's WPF helpers: the members the AutoImporter calls.
Imports System.Windows
Imports GaldeLio.Common6
Imports System.Globalization
Imports System.Windows.Markup

Partial Public Module HelperWpf

  ''' <summary>Makes the element's bindings format with the current culture.</summary>
  Public Sub SetFrameworkElementCulture(element As FrameworkElement)
    element.Language = XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.IetfLanguageTag)
  End Sub

End Module
