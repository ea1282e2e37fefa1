' Stand-in for GaldeLio.MyriadDatabaseCore6's MyriadDatabase (the SQL database can't be had): a
' database is a folder under the data folder; its settings and stations (locations) are JSON files in it.
Imports GaldeLio.Common6
Imports GaldeLio.Directory6
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups.Storage
Imports GaldeLio.MyriadDatabaseCore6.Stations
Imports Newtonsoft.Json

Partial Public Class MyriadDatabase

  Partial Public Class ReadLocationParams
    Public Property ShowInRemoteOnly As Boolean
    Public Property SoftwareTypes As List(Of LocationInfo.SoftwareTypeEnum)
  End Class

  Public Sub New(owner As Object, fileLocations As SharedSettings.FileLocationsClass, directoryDatabase As DirectoryDatabase)
    Me.FileLocations = fileLocations
    Me.DirectoryDatabase = directoryDatabase
  End Sub

  Public ReadOnly Property DirectoryDatabase As DirectoryDatabase
  Public ReadOnly Property Media As New MyriadMedia(Me)
  Public ReadOnly Property ImporterGroupStorage As ImporterGroupStorage
  Public Property LocationId As Integer

  ''' <summary>Raised for each action to be recorded in the directory's audit.</summary>
  Public Event LogActionEvent(sender As MyriadDatabase, logItem As EventItem)

  Public ReadOnly Property FileLocations As SharedSettings.FileLocationsClass
  Public ReadOnly Property DatabaseName As String
  Public ReadOnly Property DatabaseFolder As String
  Public ReadOnly Property IsOpen As Boolean
  Public Property DatabaseSettings As New DatabaseSettingsClass

  Public ReadOnly Property CurrentUser As MyriadUser
    Get
      Return TryCast(DirectoryDatabase?.CurrentUser, MyriadUser)
    End Get
  End Property

  Public ReadOnly Property MaxMediaId As Integer
    Get
      Return DatabaseSettings.Media.MaxMediaId
    End Get
  End Property

  Private ReadOnly Property SettingsFile As String
    Get
      Return IO.Path.Combine(DatabaseFolder, "DatabaseSettings.json")
    End Get
  End Property

  Public Function OpenDatabaseAsync(databaseName As String, connectionString As String, params As OpenDatabaseParams) As Task(Of Boolean)
    Dim folder = Databases.GetDatabaseFolder(connectionString, If(databaseName, ""))
    If String.IsNullOrWhiteSpace(databaseName) OrElse Not IO.Directory.Exists(folder) Then
      ReportError($"opening the database '{databaseName}'", New IO.DirectoryNotFoundException($"The database folder '{folder}' does not exist."), params?.SilentMode)
      Return Task.FromResult(False)
    End If
    _DatabaseName = databaseName
    _DatabaseFolder = folder
    DatabaseSettings = New DatabaseSettingsClass
    If IO.File.Exists(SettingsFile) AndAlso Not ReadJsonFile(SettingsFile, DatabaseSettings, $"Reading the settings of database {databaseName}", params?.SilentMode) Then Return Task.FromResult(False)
    _ImporterGroupStorage = New ImporterGroupStorage(folder)
    _IsOpen = True
    Return Task.FromResult(True)
  End Function

  Public Function SaveDatabaseSettings() As Boolean
    Return WriteJsonFile(SettingsFile, DatabaseSettings, $"Saving the settings of database {DatabaseName}")
  End Function

  Public Sub CloseDatabase()
    _IsOpen = False
    _ImporterGroupStorage = Nothing
  End Sub

  ''' <summary>The stand-in keeps no housekeeping (no SQL tables to tidy).</summary>
  Public Sub StartHousekeepingTimer(runNow As Boolean)
  End Sub

  ''' <summary>The stand-in keeps no station attributes, so there is nothing to cache.</summary>
  Public Function CacheAllStationAttributesAsync() As Task
    Return Task.CompletedTask
  End Function

  ''' <summary>
  ''' The stations whose enabler code has the feature. No enabler code can be had here, so the list
  ''' is always empty (unlicensed).
  ''' </summary>
  Public Function ReadAnyFeaturesEnabledStationsAsync(stationType As StationInfo.StationTypeEnum, features As EnablerCodeFeaturesFlags) As Task(Of Result(Of List(Of StationInfo)))
    Return Task.FromResult(New Result(Of List(Of StationInfo))(New List(Of StationInfo)))
  End Function

  Private ReadOnly Property LocationsFile As String
    Get
      Return IO.Path.Combine(DatabaseFolder, "Locations.json")
    End Get
  End Property

  Private Function ReadLocations() As List(Of LocationInfo)
    Return If(IO.File.Exists(LocationsFile), JsonConvert.DeserializeObject(Of List(Of LocationInfo))(IO.File.ReadAllText(LocationsFile)), New List(Of LocationInfo))
  End Function

  ''' <summary>Registers this machine and program in Locations.json; returns its location id.</summary>
  Public Function RegisterLocationAsync(params As RegisterLocationParams) As Task(Of IntegerResult)
    Try
      Dim locations = ReadLocations()
      Dim location = locations.FirstOrDefault(Function(l) l.LocationName = params.MachineName AndAlso l.SoftwareType = params.SoftwareType AndAlso l.ProfileName = params.ProfileName)
      If location Is Nothing Then
        location = New LocationInfo With {.LocationId = If(locations.Count = 0, 1, locations.Max(Function(l) l.LocationId) + 1),
          .LocationName = params.MachineName, .SoftwareType = params.SoftwareType, .ProfileName = params.ProfileName}
        locations.Add(location)
      End If
      location.Version = params.Version
      IO.File.WriteAllText(LocationsFile, JsonConvert.SerializeObject(locations, Formatting.Indented))
      RaiseEvent LogActionEvent(Me, New EventItem With {.Description = $"Location {location.LocationId} registered: {params.MachineName} {params.SoftwareType} {params.Version}"})
      Return Task.FromResult(New IntegerResult(location.LocationId))
    Catch ex As Exception
      Return Task.FromResult(New IntegerResult("Registering the location failed.", ex))
    End Try
  End Function

  ''' <summary>The stations of Locations.json matching the parameters.</summary>
  Public Function ReadLocationInfosAsync(params As ReadLocationParams) As Task(Of List(Of LocationInfo))
    Return Task.FromResult(ReadLocations().Where(Function(l) (Not params.ShowInRemoteOnly OrElse l.ShowInRemote) AndAlso
                                                  (params.SoftwareTypes Is Nothing OrElse params.SoftwareTypes.Contains(l.SoftwareType))).ToList())
  End Function

  ''' <summary>The media item's audio file, Nothing when there is no such item or it has none.</summary>
  Public Function GetMediaFilePath(mediaId As Integer) As String
    Dim item = Media.ReadItem(mediaId, False)
    If item?.ContentFile Is Nothing Then Return Nothing
    Return IO.Path.Combine(Media.MediaFolder, item.ContentFile)
  End Function

End Class
