' Stand-in for GaldeLio.MyriadCore6's client application types (the GaldeLio library can't be had).
Namespace Connections
  Public Enum ClientApplicationTypeEnum
    MyriadAutoImporter
    MyriadRES6
    RealEyesObjectControlCollaborator
  End Enum
End Namespace
