' Stand-in for GaldeLio.MyriadCore6's connection results (the GaldeLio library can't be had); OK is the
' name the AutoImporter uses for Success.
Imports System.ComponentModel

Namespace Connections
  Public Enum ConnectResultEnum
    Success
    <Description("Could not connect")> Failed
    OK = Success
  End Enum
End Namespace
