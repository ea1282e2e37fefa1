' Stand-in for GaldeLio.Common6's general helpers (the GaldeLio library can't be had): members the Remote Edit Server calls.
Imports System.Globalization
Imports System.Reflection

Partial Public Class DatabaseDescription
  Public Enum DatabaseTypeEnum
    Playlists
    UnknownMyriad27_MediaEngine
    NewsSE
    MyriadNews
    MyriadRemote6DirectoryDatabase
  End Enum
End Class
