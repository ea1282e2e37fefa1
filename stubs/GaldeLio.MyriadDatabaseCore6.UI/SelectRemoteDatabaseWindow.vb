' Stand-in for the database library's SelectRemoteDatabaseWindow: its display modes.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports GaldeLio.Common6.UI
Imports GaldeLio.MyriadDatabaseCore6.Stations.Settings.Connections

Partial Public Class SelectRemoteDatabaseWindow
  Inherits Window

  Partial Public Class SelectRemoteDatabaseParams
    Public Enum RemoteDatabaseDisplayModeEnum
      MediaConnection
      PerformingOCPOutputsReplication
    End Enum
  End Class

End Class
