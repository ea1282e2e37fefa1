' Stand-in for GaldeLio.MyriadSyncCore6 (the sync engine library can't be had): the provider states.
Public Enum SyncProviderStatusEnum
  Stopped
  Starting
  Started
  Terminating
End Enum
