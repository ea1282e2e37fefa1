' Stand-in for GaldeLio.MyriadDatabaseCore6's database settings (the SQL database can't be had):
' MyriadDatabase keeps them as DatabaseSettings.json in the database's folder.
Imports GaldeLio.Common6
Imports GaldeLio.MyriadCore6.CoreClasses
Imports Newtonsoft.Json

Partial Public Class DatabaseSettingsClass
  Partial Public Class MediaSettingsClass
    Public Property EnablePerStationAttributes As Boolean
    Public Property MaxMediaId As Integer = 99999
  End Class
  Public Property Media As New MediaSettingsClass
End Class
