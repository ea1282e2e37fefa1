' Stand-in for GaldeLio.MyriadCore6's Myriad version numbers (Myriad playout core).
Public Enum MyriadVersionEnum
  Myriad5
  Myriad6
End Enum
