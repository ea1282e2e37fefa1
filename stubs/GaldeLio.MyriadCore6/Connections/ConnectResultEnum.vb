' Stand-in for the Myriad core's connection results.
Imports System.ComponentModel

Namespace Connections
  Public Enum ConnectResultEnum
    OK
    <Description("Could not connect")> Failed
  End Enum
End Namespace
