' Stand-in for the media engine's shared helpers: the members the AutoImporter calls.
Imports System.IO

Partial Public Module MediaEngCoreShared

  Public Enum MyriadVersionEnum
    Myriad6
  End Enum

  ''' <summary>The application log shared by the libraries.</summary>
  Public ReadOnly Property AppLog As New AppLog

  ''' <summary>The profile's local files folder (settings and logs of the profile).</summary>
  Public Function GetMyriadLocalFilesDirectory(profileName As String, version As MyriadVersionEnum) As String
    Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "GaldeLio", "Myriad 6", "Profiles", profileName)
  End Function

End Module
