' Stand-in for the database library's remote (replication) connection details.
Namespace Stations.Settings.Connections

  Partial Public Class ReplicationConnection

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
