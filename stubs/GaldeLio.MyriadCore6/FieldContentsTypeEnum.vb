' Stand-in for GaldeLio.MyriadCore6's media content enums (Myriad playout core).
Public Enum FieldContentsTypeEnum
  Current
End Enum
