' Stand-in for GaldeLio.MyriadDatabaseCore6's MyriadDatabase (the SQL database can't be had): a
' database is a folder under the data folder; its settings and stations (locations) are JSON files in it.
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
