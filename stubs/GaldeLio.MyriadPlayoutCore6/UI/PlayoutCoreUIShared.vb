' Stand-in for GaldeLio.MyriadPlayoutCore6.UI's shared settings.
Imports GaldeLio.Common6

Namespace UI
  Partial Public Class PlayoutCoreUIShared
    Public Shared Property DebugMode As DebugMode
    Public Shared Sub SetDebugMode(mode As DebugMode)
      DebugMode = mode
    End Sub
  End Class
End Namespace
