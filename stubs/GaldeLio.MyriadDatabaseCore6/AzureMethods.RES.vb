' Stand-in for GaldeLio.MyriadDatabaseCore6's Azure storage (no cloud storage here: never connected).
Partial Public Class AzureMethods
  Partial Public Class AzureStorage
    Public Shared ReadOnly Property IsConnected As Boolean = False
  End Class
End Class
