' Stand-in for GaldeLio.MyriadCore6's replication modes of an item (the GaldeLio library can't be had).
Namespace Replication
  Public Enum ReplicationModeEnum
    None
    Clone
    Update
    UpdateConflict
    Conflict
    NoDifference
    NewItemAtOtherStation
    NewerAtOtherStation
    OlderAtOtherStation
    NewSelectedForReplication
    CannotBeReplicatedToAnOcpOutputCloudSite
  End Enum
End Namespace
