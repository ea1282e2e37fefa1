' Stand-in for GaldeLio.MyriadDatabaseCore6's OCP licence answer for an output (Myriad database).
Namespace OCP

  Public Enum OutputIsAllowedResultEnum
    No
    Allowed
  End Enum

End Namespace
