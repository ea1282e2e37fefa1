' Stand-in for GaldeLio.MyriadCore6: what a media item's content is.
Public Enum MediaContentTypesEnum
  None
  Audio
  Video
End Enum
