' Stand-in for GaldeLio.Common6.UI's CommonUIShared: the members the AutoImporter calls.
Imports System.Windows
Imports GaldeLio.Common6
Partial Public Class CommonUIShared

  Public Shared Property DebugConfig As Object

  Public Shared Sub SetDebugMode(config As Object)
    DebugConfig = config
  End Sub

End Class
