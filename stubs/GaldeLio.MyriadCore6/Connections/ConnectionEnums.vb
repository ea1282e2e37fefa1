' Stand-in for GaldeLio.MyriadCore6's connection enums (Myriad playout core).
Imports System.ComponentModel

Namespace Connections

  Public Enum ReplicationDirectionEnum
    Upload
    Download
    Complement
  End Enum

  Public Enum ConnectResultEnum
    Success
    <Description("Could not connect")> Failed
  End Enum

  Public Enum ClientApplicationTypeEnum
    RealEyesObjectControlCollaborator
  End Enum

End Namespace
