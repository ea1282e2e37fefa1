' Stand-in for GaldeLio.Common6's CommonShared (the GaldeLio library can't be had): the debug mode setting.
Imports System.Globalization
Imports System.Reflection

Partial Public Class CommonShared
  Public Shared Sub SetDebugMode(mode As DebugMode)
    DebugCode.DebugMode = mode
  End Sub
End Class
