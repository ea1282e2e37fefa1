' Stand-in for GaldeLio.Common6.UI's library settings.
Partial Public Class CommonUIShared
  Public Shared Property DebugMode As DebugMode
  Public Shared Sub SetDebugMode(mode As DebugMode)
    DebugMode = mode
  End Sub
End Class
