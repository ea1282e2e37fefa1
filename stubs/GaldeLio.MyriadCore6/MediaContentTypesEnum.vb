' Stand-in for GaldeLio.MyriadCore6's media content types (the GaldeLio library can't be had): what a media item's content is.
Public Enum MediaContentTypesEnum
  None
  Audio
  Video
  Show
  mctAll
End Enum
