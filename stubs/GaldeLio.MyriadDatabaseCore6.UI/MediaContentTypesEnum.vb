' Stand-in for the database library's MediaContentTypesEnum (media browser option).
Public Enum MediaContentTypesEnum
  mctAll
End Enum
