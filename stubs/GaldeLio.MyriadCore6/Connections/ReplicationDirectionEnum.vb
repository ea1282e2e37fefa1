' Stand-in for GaldeLio.MyriadCore6's connection enums (Myriad playout core).
Namespace Connections

  Public Enum ReplicationDirectionEnum
    Upload
    Download
    Complement
  End Enum

End Namespace
