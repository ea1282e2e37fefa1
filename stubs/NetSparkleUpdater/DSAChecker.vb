' Stand-in for NetSparkleUpdater's DSAChecker (not served here): holds the signature settings.
Namespace SignatureVerifiers
  Partial Public Class DSAChecker
    Public Sub New(mode As Enums.SecurityMode, publicKey As String, publicKeyFile As String)
      Me.SecurityMode = mode
      Me.PublicKeyFile = publicKeyFile
    End Sub
    Public ReadOnly Property SecurityMode As Enums.SecurityMode
    Public ReadOnly Property PublicKeyFile As String
  End Class
End Namespace
