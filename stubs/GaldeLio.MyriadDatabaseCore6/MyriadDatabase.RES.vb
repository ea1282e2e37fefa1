' Stand-in for GaldeLio.MyriadDatabaseCore6's MyriadDatabase (the SQL database can't be had): a
' database is a folder under the data folder; its settings and stations (locations) are JSON files in it.
Imports GaldeLio.Common6
Imports GaldeLio.MyriadCore6.CoreClasses
Imports Newtonsoft.Json

Partial Public Class MyriadDatabase

  Partial Public Class ReadLocationParams
    Public Property ShowInRemoteOnly As Boolean
    Public Property SoftwareTypes As List(Of LocationInfo.SoftwareTypeEnum)
  End Class

  Private ReadOnly _DirectoryDatabase As Directory6.DirectoryDatabase

  Public Sub New(owner As Object, fileLocations As SharedSettings.FileLocationsClass, directoryDatabase As Directory6.DirectoryDatabase)
    Me.FileLocations = fileLocations
    _DirectoryDatabase = directoryDatabase
  End Sub

  Public ReadOnly Property FileLocations As SharedSettings.FileLocationsClass
  Public ReadOnly Property DatabaseName As String
  Public ReadOnly Property DatabaseFolder As String
  Public ReadOnly Property IsOpen As Boolean
  Public Property DatabaseSettings As New DatabaseSettingsClass

  Public ReadOnly Property CurrentUser As MyriadUser
    Get
      Return TryCast(_DirectoryDatabase?.CurrentUser, MyriadUser)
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
      Append($"Database '{databaseName}' not found in {SqlConnectionSettings.GetDataFolder(connectionString)}", DebugMode.Error, DebugIndent.None)
      Return Task.FromResult(False)
    End If
    _DatabaseName = databaseName
    _DatabaseFolder = folder
    Try
      If IO.File.Exists(SettingsFile) Then DatabaseSettings = JsonConvert.DeserializeObject(Of DatabaseSettingsClass)(IO.File.ReadAllText(SettingsFile))
    Catch ex As Exception
      ReportError($"Reading the settings of database {databaseName}", ex, params?.SilentMode)
      Return Task.FromResult(False)
    End Try
    _IsOpen = True
    Return Task.FromResult(True)
  End Function

  Public Function SaveDatabaseSettings() As Boolean
    Try
      IO.File.WriteAllText(SettingsFile, JsonConvert.SerializeObject(DatabaseSettings, Formatting.Indented))
      Return True
    Catch ex As Exception
      ReportError($"Saving the settings of database {DatabaseName}", ex, False)
      Return False
    End Try
  End Function

  Public Sub CloseDatabase()
    _IsOpen = False
  End Sub

  ''' <summary>The stations of Locations.json matching the parameters.</summary>
  Public Function ReadLocationInfosAsync(params As ReadLocationParams) As Task(Of List(Of LocationInfo))
    Dim file = IO.Path.Combine(DatabaseFolder, "Locations.json")
    Dim all = If(IO.File.Exists(file), JsonConvert.DeserializeObject(Of List(Of LocationInfo))(IO.File.ReadAllText(file)), New List(Of LocationInfo))
    Return Task.FromResult(all.Where(Function(l) (Not params.ShowInRemoteOnly OrElse l.ShowInRemote) AndAlso
                                                  (params.SoftwareTypes Is Nothing OrElse params.SoftwareTypes.Contains(l.SoftwareType))).ToList())
  End Function

  ''' <summary>The media item's audio file (Media\&lt;id&gt;.*), Nothing when the item has none.</summary>
  Public Function GetMediaFilePath(mediaId As Integer) As String
    Dim folder = IO.Path.Combine(DatabaseFolder, "Media")
    If Not IO.Directory.Exists(folder) Then Return Nothing
    Return IO.Directory.GetFiles(folder, $"{mediaId}.*").FirstOrDefault()
  End Function

End Class
