' Stand-in for GaldeLio.Common6's general helpers (___BRGeneral): the members the AutoImporter calls.
Partial Public Module GeneralCode

  Public Function IsSuccess(result As ResultBase) As Boolean
    Return result IsNot Nothing AndAlso result.FailOrExceptionMessage() = ""
  End Function

  ''' <summary>The entry assembly's title, else its name.</summary>
  Public Function GetApplicationTitle() As String
    Dim entry = If(Reflection.Assembly.GetEntryAssembly(), Reflection.Assembly.GetExecutingAssembly())
    Dim title = entry.GetCustomAttributes(GetType(Reflection.AssemblyTitleAttribute), False).OfType(Of Reflection.AssemblyTitleAttribute)().FirstOrDefault()?.Title
    Return If(title > "", title, entry.GetName().Name)
  End Function

End Module
