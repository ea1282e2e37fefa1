' Stand-in for GaldeLio.MyriadMediaEngineCore6's MediaEngCoreShared (the GaldeLio library can't be had).
Partial Public Module MediaEngCoreShared

  Public Enum MyriadVersionEnum
    Myriad5 = 5
    v6 = 6
    Myriad6 = v6
  End Enum

  ''' <summary>The application log shared by the libraries.</summary>
  Public ReadOnly Property AppLog As New AppLog

  ''' <summary>The profile's local files folder (under the user's local application data).</summary>
  Public Function GetMyriadLocalFilesDirectory(profileName As String, version As MyriadVersionEnum) As String
    Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "GaldeLio", $"Myriad v{CInt(version)}", profileName)
  End Function

End Module
