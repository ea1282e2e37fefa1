' Stand-in for GaldeLio.Common6's CheckDirectoryResultsEnum (the GaldeLio library can't be had).
Public Enum CheckDirectoryResultsEnum
  Valid
  ValidButMissing
  InvalidPath
End Enum
