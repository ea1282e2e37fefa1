' Stand-in for GaldeLio.Common6.UI's shared resource dictionary (styles of the GaldeLio programs): empty.
Imports System.Windows
Imports GaldeLio.Common6
<Assembly: System.Windows.Markup.XmlnsDefinition("http://galdelio.co.nz/Common6/XAML", "GaldeLio.Common6.UI")>

Partial Public Class Common6ResourceDictionary
  Inherits ResourceDictionary
End Class
