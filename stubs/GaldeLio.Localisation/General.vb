' Stand-in for GaldeLio.Localisation's general helpers.
Partial Public Class General
  ''' <summary>The running program's title (its assembly title, else its product name).</summary>
  Public Shared Function GetApplicationTitle() As String
    Dim entry = If(Reflection.Assembly.GetEntryAssembly(), Reflection.Assembly.GetCallingAssembly())
    Dim title = CType(Attribute.GetCustomAttribute(entry, GetType(Reflection.AssemblyTitleAttribute)), Reflection.AssemblyTitleAttribute)?.Title
    Return If(String.IsNullOrEmpty(title), entry.GetName().Name, title)
  End Function
End Class
