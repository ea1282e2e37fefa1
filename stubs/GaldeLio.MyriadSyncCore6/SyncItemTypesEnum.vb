' Stand-in for GaldeLio.MyriadSyncCore6: the kinds of media sync group.
Public Enum SyncItemTypesEnum
  MediaIdRange
  MediaType
End Enum
