' Stand-in for GaldeLio.MyriadCore6's media content types (the GaldeLio library can't be had).
Public Enum MediaContentTypesEnum
  Show
  mctAll
End Enum
