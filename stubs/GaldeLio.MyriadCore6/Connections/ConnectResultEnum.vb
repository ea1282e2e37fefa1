' Stand-in for GaldeLio.MyriadCore6's connection enums (Myriad playout core).
Imports System.ComponentModel

Namespace Connections

  Public Enum ConnectResultEnum
    Success
    <Description("Could not connect")> Failed
  End Enum

End Namespace
