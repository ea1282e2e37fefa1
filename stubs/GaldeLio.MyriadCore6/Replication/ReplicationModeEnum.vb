' Stand-in for GaldeLio.MyriadCore6's replication modes (Myriad playout core).
Namespace Replication

  Public Enum ReplicationModeEnum
    NoDifference
    NewItemAtOtherStation
    NewerAtOtherStation
    OlderAtOtherStation
    NewSelectedForReplication
    CannotBeReplicatedToAnOcpOutputCloudSite
  End Enum

End Namespace
