' Stand-in for GaldeLio.MyriadDatabaseCore6's shared database functions (Myriad database): a
' station's playout connections, kept as a file in the database's folder.
Imports GaldeLio.Common6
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
                        Dim file = Path.Combine(database.DatabaseFolder, "StationSettings", settingsStationId & ".json")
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

