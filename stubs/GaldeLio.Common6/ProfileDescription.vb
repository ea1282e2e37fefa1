' Stand-in for GaldeLio.Common6's general helpers (the GaldeLio library can't be had): members the Remote Edit Server calls.
Imports System.Globalization
Imports System.Reflection

Partial Public Class ProfileDescription
  <Flags>
  Public Enum LocationTypeFlags
    UserRoaming = 1
    Local = 2
    Azure = 4
  End Enum
End Class
