' Stand-in for GaldeLio.MyriadMediaEngineCore6's shared functions (Myriad media engine library):
' a profile's local files folder (%LOCALAPPDATA%\GaldeLio\Myriad <version>\Profiles\<profile>).
Imports GaldeLio.MyriadCore6

Partial Public Module MediaEngCoreShared

  Public Function GetMyriadLocalFilesDirectory(profileName As String, version As MyriadVersionEnum) As String
    Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "GaldeLio",
                           If(version = MyriadVersionEnum.Myriad5, "Myriad 5", "Myriad 6"), "Profiles", profileName)
  End Function

  ''' <summary>The Myriad item type of a media item (its own type).</summary>
  Public Function GetMyriadItemTypeFromMediaItem(mediaItem As Object) As MediaItemTypes
    Return CType(mediaItem.ItemType, MediaItemTypes)
  End Function

  Public Function CheckFileExists(filename As String) As Boolean
    Return Not String.IsNullOrWhiteSpace(filename) AndAlso IO.File.Exists(filename)
  End Function

End Module
