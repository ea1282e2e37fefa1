' Stand-in for GaldeLio.MyriadMediaEngineCore6's MediaEngCoreShared (the GaldeLio library can't be had).
Partial Public Class MediaEngCoreShared

  Public Enum MyriadVersionEnum
    v6 = 6
  End Enum

  ''' <summary>The profile's local files folder (under the user's local application data).</summary>
  Public Shared Function GetMyriadLocalFilesDirectory(profileName As String, version As MyriadVersionEnum) As String
    Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "GaldeLio", $"Myriad v{CInt(version)}", profileName)
  End Function

End Class
