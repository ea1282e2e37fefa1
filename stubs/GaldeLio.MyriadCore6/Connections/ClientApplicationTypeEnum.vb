' Stand-in for the Myriad core's client application types.
Namespace Connections
  Public Enum ClientApplicationTypeEnum
    MyriadAutoImporter
  End Enum
End Namespace
