' Stand-in for GaldeLio.Common6's CommonShared: the members the AutoImporter calls.
Partial Public Class CommonShared

  ''' <summary>The library's debug settings (the stand-in logs through DebugCode whatever they are).</summary>
  Public Shared Property DebugConfig As Object

  Public Shared Sub SetDebugMode(config As Object)
    DebugConfig = config
  End Sub

End Class
