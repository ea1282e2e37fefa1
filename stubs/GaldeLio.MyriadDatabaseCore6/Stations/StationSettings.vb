' Stand-in for GaldeLio.MyriadDatabaseCore6's station settings (Myriad database): the playout
' connections of a station, among them the OCP connection that feeds now-playing data.
Namespace Stations

  Partial Public Class StationSettings
    Public Property SettingsStationId As Integer
    Public Property Connections As New List(Of Settings.Connections.ConnectionSettingsBase)
  End Class

End Namespace

Namespace Stations.Settings.Connections

  Partial Public MustInherit Class ConnectionSettingsBase
    Public Property IsEnabled As Boolean
    Public Property ConnectionNumber As Integer
  End Class

  ''' <summary>An OCP connection: the playout sends the station's now-playing data to ComputerAddress.</summary>
  Partial Public Class OcpSettings
    Inherits ConnectionSettingsBase
    Public Property StationId As Integer
    Public Property StationReference As String = ""
    Public Property SendNowPlayingInformation As Boolean
    Public Property ComputerAddress As String = ""
  End Class

End Namespace
