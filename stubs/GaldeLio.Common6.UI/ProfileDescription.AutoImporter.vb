' Stand-in for GaldeLio's ProfileDescription: the members the AutoImporter calls.
Imports System.Windows
Imports GaldeLio.Common6
Imports System.IO

Partial Public Class ProfileDescription
  <Flags>
  Public Enum LocationTypeFlags
    Local = 1
    Azure = 2
  End Enum
End Class
