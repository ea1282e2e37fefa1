' Stand-in for GaldeLio.Common6's ShowAlwaysWhenChangedEnum (the GaldeLio library can't be had).
Public Enum ShowAlwaysWhenChangedEnum
  No = 0
  Yes = 1
  AlwaysWhenUpdated = 2
End Enum
