' Stand-in for GaldeLio.Common6's general helpers (the GaldeLio library can't be had): members the programs call.
Imports System.Globalization
Imports System.Reflection

Partial Public Module GeneralCode

  ''' <summary>The entry program's title (AssemblyTitle), else its name.</summary>
  Public Function GetApplicationTitle() As String
    Dim asm = If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly())
    Dim title = asm.GetCustomAttribute(Of AssemblyTitleAttribute)()?.Title
    Return If(String.IsNullOrEmpty(title), asm.GetName().Name, title)
  End Function

  ''' <summary>True when another process of this program's name runs in the same session.</summary>
  Public Function IsApplicationAlreadyRunning(showMessage As Boolean) As Boolean
    Dim current = Process.GetCurrentProcess()
    Dim running = Process.GetProcessesByName(current.ProcessName).Any(Function(p) p.Id <> current.Id AndAlso p.SessionId = current.SessionId)
    If running Then Append($"{current.ProcessName} is already running", DebugMode.Normal, DebugIndent.None)
    Return running
  End Function

  Public Function CheckFileExists(path As String) As Boolean
    Try
      Return Not String.IsNullOrWhiteSpace(path) AndAlso IO.File.Exists(path)
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function CheckDirectoryIsValid(path As String, silentMode As Boolean) As CheckDirectoryResultsEnum
    Try
      If String.IsNullOrWhiteSpace(path) OrElse Not IO.Path.IsPathRooted(path) Then Return CheckDirectoryResultsEnum.InvalidPath
      Dim full = IO.Path.GetFullPath(path)
      Return If(IO.Directory.Exists(full), CheckDirectoryResultsEnum.Valid, CheckDirectoryResultsEnum.ValidButMissing)
    Catch ex As Exception
      Return CheckDirectoryResultsEnum.InvalidPath
    End Try
  End Function

  ''' <summary>True for a result without failure (and, for a Boolean result, True).</summary>
  Public Function IsSuccess(result As ResultBase) As Boolean
    If result Is Nothing OrElse result.FailOrExceptionMessage() > "" Then Return False
    Return Not (TypeOf result Is BooleanResult) OrElse CType(result, BooleanResult).Result
  End Function

  Public Function GetApplicationInformationalVersion(includeBuild As Boolean) As String
    Dim entry = If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly())
    Dim info = entry.GetCustomAttribute(Of AssemblyInformationalVersionAttribute)()?.InformationalVersion
    Return If(info > "", info, entry.GetName().Version.ToString(If(includeBuild, 4, 3)))
  End Function

  ''' <summary>Replaces the characters a file name can't hold.</summary>
  Public Function SanitiseFilename(fileName As String, replacement As String) As String
    For Each c In IO.Path.GetInvalidFileNameChars()
      fileName = fileName.Replace(c.ToString(), replacement)
    Next
    Return fileName
  End Function

End Module
