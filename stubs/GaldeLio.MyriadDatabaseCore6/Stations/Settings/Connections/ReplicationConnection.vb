' Stand-in for the database library's replication connection: the remote database settings under the
' name the AutoImporter uses.
Namespace Stations.Settings.Connections

  Partial Public Class ReplicationConnection
    Inherits RemoteDatabaseSettings
  End Class

End Namespace
