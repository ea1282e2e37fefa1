' Stand-in for GaldeLio.MyriadDatabaseCore6's application settings (Myriad database).
Partial Public Class ApplicationSettings
  Public Enum ShowVersionHistoryOnStartupEnum
    NoneEver
    NewVersion
    AllVersions
  End Enum
End Class
