' Stand-in for GaldeLio.MyriadSyncCore6: the kinds of sync provider.
Public Enum SyncProvidersEnum
  TransportMedia
End Enum
