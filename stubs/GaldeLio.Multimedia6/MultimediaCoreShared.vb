' Stand-in for GaldeLio.Multimedia6's (and GaldeLio.Multimedia6.UI's) library settings (the GaldeLio library can't be had).
Imports GaldeLio.Common6

Partial Public Class MultimediaCoreShared
  Public Shared Property DebugMode As DebugMode
  Public Shared Sub SetDebugMode(mode As DebugMode)
    DebugMode = mode
  End Sub
End Class

Namespace UI
  Partial Public Class MultimediaUIShared
    Public Shared Property DebugMode As DebugMode
    Public Shared Sub SetDebugMode(mode As DebugMode)
      DebugMode = mode
    End Sub
  End Class
End Namespace
