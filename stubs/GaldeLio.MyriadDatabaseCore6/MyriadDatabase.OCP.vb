' Stand-in for GaldeLio.MyriadDatabaseCore6's MyriadDatabase (the Myriad SQL database can't be had):
' the members OCP calls. Records are files in the database's folder: stations.json (a list of StationInfo),
' station settings under StationSettings\<id>.json and the OCP storage under OCP\.
' Station enabler codes are licences: none is found, ever.
Imports System.IO
Imports System.Threading.Tasks
Imports Newtonsoft.Json
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.Stations

Partial Public Class MyriadDatabase

  Private _OcpStorage As OcpStorage
  Public ReadOnly Property OcpStorage As OcpStorage
    Get
      If _OcpStorage Is Nothing OrElse _OcpStorage.Folder <> Path.Combine(DatabaseFolder, "OCP") Then _OcpStorage = New OcpStorage(Path.Combine(DatabaseFolder, "OCP"))
      Return _OcpStorage
    End Get
  End Property

  Private Function ReadStationInfos() As List(Of StationInfo)
    Dim file = Path.Combine(DatabaseFolder, "stations.json")
    If Not IO.File.Exists(file) Then Return New List(Of StationInfo)
    Return If(JsonConvert.DeserializeObject(Of List(Of StationInfo))(IO.File.ReadAllText(file)), New List(Of StationInfo))
  End Function

  ''' <summary>The station, or Nothing when the database holds no station with that id.</summary>
  Public Function GetStationInfo(stationId As Integer) As StationInfo
    Return ReadStationInfos().FirstOrDefault(Function(s) s.StationId = stationId)
  End Function

  Public Function ReadStationInfoAsync(stationId As Integer, silentMode As Boolean) As Task(Of StationInfo)
    Return Task.Run(Function() GetStationInfo(stationId))
  End Function

  ''' <summary>Licence check: the stand-in finds no enabler code for any station.</summary>
  Public Function ReadStationEnablerCodeAsync(stationId As Integer, silentMode As Boolean, useCache As Boolean, includeExpired As Boolean) As Task(Of StationEnablerCode)
    Return Task.FromResult(Of StationEnablerCode)(Nothing)
  End Function

  ''' <summary>The station's settings (its playout connections), or Nothing when none are kept.</summary>
  Public Function GetStationSettings(stationId As Integer, silentMode As Boolean) As StationSettings
    Dim file = Path.Combine(DatabaseFolder, "StationSettings", stationId & ".json")
    If Not IO.File.Exists(file) Then Return Nothing
    Return JsonConvert.DeserializeObject(Of StationSettings)(IO.File.ReadAllText(file), New JsonSerializerSettings With {.TypeNameHandling = TypeNameHandling.Auto})
  End Function


  ''' <summary>Every station of the database (the filter and flags are not used by the stand-in).</summary>
  Public Function ReadStationInfos(filter As Object, silentMode As Boolean, includeDisabled As Boolean) As List(Of StationInfo)
    Return ReadStationInfos()
  End Function

  ''' <summary>Station settings are read from their file on each call, so there is nothing to refresh.</summary>
  Public Sub RefreshStationSettings(stationId As Integer, silentMode As Boolean)
  End Sub


  ''' <summary>Each station has its own attributes set, numbered as the station.</summary>
  Public Function GetStationAttributesId(stationId As Integer) As Integer
    Return stationId
  End Function

End Class
