' Stand-in for the Myriad core's replication directions.
Namespace Connections
  Public Enum ReplicationDirectionEnum
    [In]
    Out
  End Enum
End Namespace
