' Stand-in for the Myriad core's replication modes of an item.
Namespace Replication
  Public Enum ReplicationModeEnum
    None
    Clone
    Update
    UpdateConflict
    Conflict
  End Enum
End Namespace
