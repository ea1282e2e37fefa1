' Stand-in for GaldeLio.MyriadCore6's connection enums (Myriad playout core).
Namespace Connections

  Public Enum ClientApplicationTypeEnum
    RealEyesObjectControlCollaborator
  End Enum

End Namespace
