' Stand-in for the directory (sign-in) library's DirectoryShared: the members the AutoImporter calls.
Imports GaldeLio.Common6

Partial Public Class DirectoryShared

  Public Shared Property DebugConfig As Object

  Public Shared Sub SetDebugMode(config As Object)
    DebugConfig = config
  End Sub

End Class
