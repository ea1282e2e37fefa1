' Stand-in for GaldeLio's Myriad database (SQL Server): a database is a folder named after it under the
' folder the connection string names; each storage keeps its records there as JSON files.
Imports System.IO
Imports GaldeLio.Common6
Imports GaldeLio.Directory6
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups.Storage
Imports GaldeLio.MyriadDatabaseCore6.Stations
Imports Newtonsoft.Json

Partial Public Class MyriadDatabase

  Public ReadOnly Property FileLocations As SharedSettings.FileLocationsClass
  Public ReadOnly Property DirectoryDatabase As DirectoryDatabase
  Public ReadOnly Property DatabaseName As String
  Public ReadOnly Property DataFolder As String
  Public ReadOnly Property Media As MyriadMedia
  Public ReadOnly Property ImporterGroupStorage As ImporterGroupStorage

  Public Sub New(owner As Object, fileLocations As SharedSettings.FileLocationsClass, directoryDatabase As DirectoryDatabase)
    Me.FileLocations = fileLocations
    Me.DirectoryDatabase = directoryDatabase
  End Sub

  Public Function OpenDatabaseAsync(name As String, connectionString As String, params As OpenDatabaseParams) As Task(Of Boolean)
    Dim folder = Path.Combine(connectionString, name)
    If Not Directory.Exists(folder) Then
      ReportError($"opening the database '{name}'", New DirectoryNotFoundException($"The database folder '{folder}' does not exist."), params?.Silent)
      Return Task.FromResult(False)
    End If
    _DatabaseName = name
    _DataFolder = folder
    _Media = New MyriadMedia(folder)
    _ImporterGroupStorage = New ImporterGroupStorage(folder)
    Return Task.FromResult(True)
  End Function

  ''' <summary>Raised for each action to be recorded in the directory's audit.</summary>
  Public Event LogActionEvent(sender As MyriadDatabase, logItem As EventItem)

  Public Property LocationId As Integer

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

  ''' <summary>Registers this machine and program in Locations.json; returns its location id.</summary>
  Public Function RegisterLocationAsync(params As RegisterLocationParams) As Task(Of IntegerResult)
    Try
      Dim file = Path.Combine(DataFolder, "Locations.json")
      Dim locations = If(IO.File.Exists(file), JsonConvert.DeserializeObject(Of List(Of RegisterLocationParams))(IO.File.ReadAllText(file)), New List(Of RegisterLocationParams))
      Dim index = locations.FindIndex(Function(l) l.MachineName = params.MachineName AndAlso l.SoftwareType = params.SoftwareType AndAlso l.ProfileName = params.ProfileName)
      If index < 0 Then
        locations.Add(params)
        index = locations.Count - 1
      End If
      locations(index).Version = params.Version
      IO.File.WriteAllText(file, JsonConvert.SerializeObject(locations, Formatting.Indented))
      RaiseEvent LogActionEvent(Me, New EventItem With {.Description = $"Location {index + 1} registered: {params.MachineName} {params.SoftwareType} {params.Version}"})
      Return Task.FromResult(New IntegerResult(index + 1))
    Catch ex As Exception
      Return Task.FromResult(New IntegerResult("Registering the location failed.", ex))
    End Try
  End Function

  Public Sub CloseDatabase()
    _Media = Nothing
    _ImporterGroupStorage = Nothing
  End Sub

End Class
