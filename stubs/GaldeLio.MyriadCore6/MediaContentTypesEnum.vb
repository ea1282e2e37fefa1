' Stand-in for GaldeLio.MyriadCore6's media content enums (Myriad playout core).
Public Enum MediaContentTypesEnum
  Audio
End Enum
