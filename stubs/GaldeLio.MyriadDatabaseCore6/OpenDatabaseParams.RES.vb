' Stand-in for GaldeLio.MyriadDatabaseCore6's MyriadDatabase (the SQL database can't be had): a
' database is a folder under the data folder; its settings and stations (locations) are JSON files in it.
Imports GaldeLio.Common6
Imports GaldeLio.MyriadCore6.CoreClasses
Imports Newtonsoft.Json

Partial Public Class OpenDatabaseParams
  Public Sub New(checkVersion As Boolean, silentMode As Boolean)
    Me.SilentMode = silentMode
  End Sub
  Public Property SilentMode As Boolean
End Class
