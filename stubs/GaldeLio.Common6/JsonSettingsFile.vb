' Part of the GaldeLio.Common6 stand-in: the stand-ins keep their settings as JSON files; this reads and
' writes one, reporting a failure under the caller's own text.
Imports Newtonsoft.Json

Public Module JsonSettingsFile

  Private ReadOnly DefaultSettings As New JsonSerializerSettings With {.ObjectCreationHandling = ObjectCreationHandling.Replace, .Formatting = Formatting.Indented}

  ''' <summary>Fills target from the file; False when there is no file, or it can't be read (reported as action).</summary>
  Public Function ReadJsonFile(path As String, target As Object, action As String, silentMode As Boolean, Optional settings As JsonSerializerSettings = Nothing) As Boolean
    Try
      If Not IO.File.Exists(path) Then Return False
      JsonConvert.PopulateObject(IO.File.ReadAllText(path), target, If(settings, DefaultSettings))
      Return True
    Catch ex As Exception
      DebugCode.ReportError(action, ex, silentMode)
      Return False
    End Try
  End Function

  ''' <summary>Writes value to the file, making its folder; False when it can't (reported as action).</summary>
  Public Function WriteJsonFile(path As String, value As Object, action As String, Optional settings As JsonSerializerSettings = Nothing) As Boolean
    Try
      IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
      IO.File.WriteAllText(path, JsonConvert.SerializeObject(value, If(settings, DefaultSettings)))
      Return True
    Catch ex As Exception
      DebugCode.ReportError(action, ex, False)
      Return False
    End Try
  End Function

End Module
