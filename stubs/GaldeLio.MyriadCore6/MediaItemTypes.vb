' Stand-in for GaldeLio.MyriadCore6's media item types (Myriad playout core).
Public Enum MediaItemTypes
  Song
  Link
  Jingle
  Advert
  News
  Other
End Enum
