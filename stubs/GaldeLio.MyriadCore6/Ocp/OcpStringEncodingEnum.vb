' Stand-in for GaldeLio.MyriadCore6 (Myriad playout core, can't be had): how tag values are
' escaped when a format string is processed.
Namespace Ocp

  Public Enum OcpStringEncodingEnum
    None
    Url
    Xml
    Json
  End Enum

End Namespace
