' Stand-in for GaldeLio.MyriadDatabaseCore6's remote database connection (Myriad database): a
' remote edit server's address, port and sign-in.
Namespace Stations.Settings.Connections

  Partial Public Class RemoteDatabaseSettings
    Public Property ConnectByProfile As Boolean
    Public Property ComputerAddress As String = ""
    Public Property Port As Integer
    Public Property Username As String = ""
    Public Property Password As String = ""

    Public Function GetComputerAddressAndPort() As String
      Return If(Port > 0, $"{ComputerAddress}:{Port}", ComputerAddress)
    End Function
  End Class

End Namespace
