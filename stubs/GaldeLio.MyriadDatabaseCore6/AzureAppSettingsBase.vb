' Stand-in for GaldeLio.MyriadDatabaseCore6's Azure application settings base (Azure storage of
' settings can't be had): nothing is stored in Azure.
Namespace AzureMethods

  Partial Public Class AzureAppSettingsBase
  End Class

End Namespace
