' Stand-in for GaldeLio.MyriadDatabaseCore6's RemoteResources strings (the library's resources can't be had): the texts the programs read.
Namespace My.Resources

  Partial Public Class RemoteResources
    Public Shared ReadOnly Property ValueCouldNotFindX509CertificateCreateOneNowPromptText As String = "{0} could not find its X509 certificate.{1}Create one now?"
    Public Shared ReadOnly Property LaunchingRESConfigDidNotAllowToolToRunErrorText As String = "Launching the Remote Edit Server configuration tool (the tool was not allowed to run)"
    Public Shared ReadOnly Property RemoteShutdownRequestText As String = "Shutdown requested remotely."
  End Class

End Namespace
