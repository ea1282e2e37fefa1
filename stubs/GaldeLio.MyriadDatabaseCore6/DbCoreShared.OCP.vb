' Stand-in for GaldeLio.MyriadDatabaseCore6's shared database functions (Myriad database): the
' stations list, station settings (playout connections) and social media post parameters, kept as
' files under the database's data folder.
Imports System.IO
Imports GaldeLio.MyriadCore6.Connections
Imports System.Threading.Tasks
Imports Newtonsoft.Json
Imports GaldeLio.MyriadDatabaseCore6.Stations
Imports GaldeLio.MyriadDatabaseCore6.Stations.Settings.Connections

Partial Public Class DbCoreShared

  ''' <summary>Saves the station's playout connections (StationSettings\&lt;id&gt;.json).</summary>
  Public Shared Function WriteStationConnectionsAsync(database As MyriadDatabase, settingsStationId As Integer, connections As List(Of ConnectionSettingsBase)) As Task(Of BooleanResult)
    Return Task.Run(Function()
                      Try
                        Dim file = Path.Combine(database.DataFolder, "StationSettings", settingsStationId & ".json")
                        Directory.CreateDirectory(Path.GetDirectoryName(file))
                        Dim settings As New StationSettings With {.SettingsStationId = settingsStationId, .Connections = connections}
                        IO.File.WriteAllText(file, JsonConvert.SerializeObject(settings, New JsonSerializerSettings With {.TypeNameHandling = TypeNameHandling.Auto}))
                        Return New BooleanResult With {.Result = True}
                      Catch ex As Exception
                        Return New BooleanResult With {.Exception = ex}
                      End Try
                    End Function)
  End Function

End Class

Partial Public Class MyriadDatabase

  ''' <summary>Every station of the database (the filter and flags are not used by the stand-in).</summary>
  Public Function ReadStationInfos(filter As Object, silentMode As Boolean, includeDisabled As Boolean) As List(Of StationInfo)
    Return ReadStationInfos()
  End Function

  ''' <summary>Station settings are read from their file on each call, so there is nothing to refresh.</summary>
  Public Sub RefreshStationSettings(stationId As Integer, silentMode As Boolean)
  End Sub

End Class

Partial Public Class ApplicationSettings
  Public Enum ShowVersionHistoryOnStartupEnum
    NoneEver
    NewVersion
    AllVersions
  End Enum
End Class

Namespace SocialMedia

  Partial Public Class SocialMediaPostParams
    Public Property MessageToPost As String = ""
    Public Property PostToTwitter As Boolean?
    Public Property PostToFacebook As Boolean?
    Public Property PostToBluesky As Boolean?
    Public Property InAppNotification As Boolean?
  End Class

End Namespace
