' Stand-in for GaldeLio.Common6.UI's HelperWpf.
Partial Public Class HelperWpf
  ''' <summary>Formats the element's bindings in the user's culture.</summary>
  Public Shared Sub SetFrameworkElementCulture(element As FrameworkElement)
    element.Language = Markup.XmlLanguage.GetLanguage(Threading.Thread.CurrentThread.CurrentCulture.IetfLanguageTag)
  End Sub
End Class
