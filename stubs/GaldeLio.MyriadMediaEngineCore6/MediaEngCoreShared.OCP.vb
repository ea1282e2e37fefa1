' Stand-in for GaldeLio.MyriadMediaEngineCore6's shared functions (Myriad media engine library).
Imports GaldeLio.MyriadCore6

Partial Public Module MediaEngCoreShared

  ''' <summary>The Myriad item type of a media item (its own type).</summary>
  Public Function GetMyriadItemTypeFromMediaItem(mediaItem As Object) As MediaItemTypes
    Return CType(mediaItem.ItemType, MediaItemTypes)
  End Function

  Public Function CheckFileExists(filename As String) As Boolean
    Return Not String.IsNullOrWhiteSpace(filename) AndAlso IO.File.Exists(filename)
  End Function

End Module
