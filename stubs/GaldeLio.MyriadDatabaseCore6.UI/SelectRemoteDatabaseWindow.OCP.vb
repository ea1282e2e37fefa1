' Stand-in for GaldeLio.MyriadDatabaseCore6.UI's remote database picker (Myriad database UI): its display modes.
Partial Public Class SelectRemoteDatabaseWindow
  Partial Public Class SelectRemoteDatabaseParams
    Public Enum RemoteDatabaseDisplayModeEnum
      PerformingOCPOutputsReplication
    End Enum
  End Class
End Class
