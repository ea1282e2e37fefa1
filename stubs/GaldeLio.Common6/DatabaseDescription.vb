' Stand-in for GaldeLio.Common6's general helpers (the GaldeLio library can't be had): members the programs call.
Imports System.Globalization
Imports System.Reflection

Partial Public Class DatabaseDescription
  Public Enum DatabaseTypeEnum
    Playlists
    MyriadPlayout
    UnknownMyriad27_MediaEngine
    NewsSE
    MyriadNews
    MyriadRemote6DirectoryDatabase
  End Enum
End Class
