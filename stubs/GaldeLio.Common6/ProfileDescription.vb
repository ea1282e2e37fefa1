' Stand-in for GaldeLio.Common6's ProfileDescription (the GaldeLio library can't be had): its location type flags.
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
