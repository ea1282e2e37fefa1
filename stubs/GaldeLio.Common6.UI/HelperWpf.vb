' Stand-in for GaldeLio.Common6.UI's HelperWpf namespace (the GaldeLio library can't be had).
Namespace Global.HelperWpf
  Partial Public Module HelperWpfFunctions
    ''' <summary>Formats the element's bindings in the user's culture.</summary>
    Public Sub SetFrameworkElementCulture(element As FrameworkElement)
      element.Language = Markup.XmlLanguage.GetLanguage(Threading.Thread.CurrentThread.CurrentCulture.IetfLanguageTag)
    End Sub
  End Module
End Namespace
