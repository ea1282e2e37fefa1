' Stand-in for GaldeLio.Directory6.UI's library settings.
Partial Public Class DirectoryUIShared
  Public Shared Property DebugMode As DebugMode
  Public Shared Sub SetDebugMode(mode As DebugMode)
    DebugMode = mode
  End Sub
End Class
