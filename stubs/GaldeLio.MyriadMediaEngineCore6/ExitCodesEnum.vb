' Stand-in for GaldeLio.MyriadMediaEngineCore6's exit codes (the GaldeLio library can't be had).
Public Enum ExitCodesEnum
  Ok = 0
End Enum
