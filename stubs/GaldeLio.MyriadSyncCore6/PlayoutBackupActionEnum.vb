' Stand-in for GaldeLio.MyriadSyncCore6: what the backup does with a queued row.
Public Enum PlayoutBackupActionEnum
  Unknown
  Create
  Delete
End Enum
