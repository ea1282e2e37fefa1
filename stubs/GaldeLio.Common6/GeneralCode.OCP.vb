' Stand-in for GaldeLio.Common6's GeneralCode (GaldeLio library): the running program's title.
Partial Public Module GeneralCode

  ''' <summary>The entry assembly's title (its name when it has none).</summary>
  Public Function GetApplicationTitle() As String
    Dim entry = Reflection.Assembly.GetEntryAssembly
    If entry Is Nothing Then Return ""
    Dim title = CType(Attribute.GetCustomAttribute(entry, GetType(Reflection.AssemblyTitleAttribute)), Reflection.AssemblyTitleAttribute)?.Title
    Return If(String.IsNullOrEmpty(title), entry.GetName.Name, title)
  End Function

End Module
