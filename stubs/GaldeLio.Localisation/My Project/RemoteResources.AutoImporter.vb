' Stand-in for GaldeLio.Localisation's remote resources: the strings the AutoImporter shows (English).
Namespace My.Resources

  Partial Public Class RemoteResources
    Public Shared ReadOnly Property RemoteShutdownRequestText As String = "Shutdown requested remotely."
  End Class

End Namespace
