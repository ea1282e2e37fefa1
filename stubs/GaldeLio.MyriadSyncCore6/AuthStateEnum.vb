' Stand-in for GaldeLio.MyriadSyncCore6: where a cloud sign-in stands.
Public Enum AuthStateEnum
  Idle
  Authenticating
  Revoking
End Enum
