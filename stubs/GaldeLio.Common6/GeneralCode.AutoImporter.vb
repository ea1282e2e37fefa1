' Stand-in for GaldeLio.Common6's general helpers (___BRGeneral): the members the AutoImporter calls.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices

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

  Public Function GetApplicationInformationalVersion(includeBuild As Boolean) As String
    Dim entry = If(Reflection.Assembly.GetEntryAssembly(), Reflection.Assembly.GetExecutingAssembly())
    Dim info = entry.GetCustomAttributes(GetType(Reflection.AssemblyInformationalVersionAttribute), False).OfType(Of Reflection.AssemblyInformationalVersionAttribute)().FirstOrDefault()?.InformationalVersion
    Return If(info > "", info, entry.GetName().Version.ToString(If(includeBuild, 4, 3)))
  End Function

  ''' <summary>True when another process of this program's name is running.</summary>
  Public Function IsApplicationAlreadyRunning(showMessage As Boolean) As Boolean
    Dim current = Process.GetCurrentProcess()
    Return Process.GetProcessesByName(current.ProcessName).Any(Function(p) p.Id <> current.Id)
  End Function

  ''' <summary>Replaces the characters a file name can't hold.</summary>
  Public Function SanitiseFilename(fileName As String, replacement As String) As String
    For Each c In Path.GetInvalidFileNameChars()
      fileName = fileName.Replace(c.ToString(), replacement)
    Next
    Return fileName
  End Function

  ''' <summary>The enum value's Description attribute, else its name.</summary>
  <Extension>
  Public Function EnumDescription(value As [Enum]) As String
    Dim field = value.GetType().GetField(value.ToString())
    Dim description = field?.GetCustomAttributes(GetType(DescriptionAttribute), False).OfType(Of DescriptionAttribute)().FirstOrDefault()
    Return If(description?.Description, value.ToString())
  End Function

End Module
