' Stand-in for GaldeLio.MyriadDatabaseCore6's shared profile settings: the members the Playout Backup reads.
Partial Public Class SharedSettings
  Public Property ProfileName As String
  Public Property FileLocations As New FileLocationsClass
End Class
