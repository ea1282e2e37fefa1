' Stand-in for GaldeLio.MyriadDatabaseCore6's station enabler code (a licence): the stand-in
' database never returns one (see MyriadDatabase.ReadStationEnablerCodeAsync).
Partial Public Class StationEnablerCode
  Public ReadOnly Property Ocp As Boolean
  Public ReadOnly Property OcpPro As Boolean
End Class
