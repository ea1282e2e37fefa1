' Stand-in for GaldeLio.Common6's general helpers (the GaldeLio library can't be had): members the Remote Edit Server calls.
Imports System.Globalization
Imports System.Reflection

Partial Public Class CommonShared
  Public Shared Sub SetDebugMode(mode As DebugMode)
    DebugCode.DebugMode = mode
  End Sub
End Class
