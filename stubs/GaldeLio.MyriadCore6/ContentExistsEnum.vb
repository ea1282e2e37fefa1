' Stand-in for GaldeLio.MyriadCore6: whether a media item's content file was found.
Public Enum ContentExistsEnum
  Unknown
  Yes
  No
End Enum
