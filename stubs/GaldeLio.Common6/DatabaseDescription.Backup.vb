' Stand-in for GaldeLio.Common6's database description: the kinds of database.
Partial Public Class DatabaseDescription
  Public Enum DatabaseTypeEnum
    MyriadPlayout
  End Enum
End Class
