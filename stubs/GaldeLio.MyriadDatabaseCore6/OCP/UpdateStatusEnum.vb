' Stand-in for GaldeLio.MyriadDatabaseCore6's OCP output update state (Myriad database).
Namespace OCP

  Public Enum UpdateStatusEnum
    None
    Updating
    Success
    Failed
  End Enum

End Namespace
