' Stand-in for GaldeLio's Myriad database (SQL Server): a database is a folder named after it under the
' folder the connection string names; each storage keeps its records there as JSON files.
Imports System.IO
Imports GaldeLio.Common6
Imports GaldeLio.Directory6
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups.Storage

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

  Public Sub CloseDatabase()
    _Media = Nothing
    _ImporterGroupStorage = Nothing
  End Sub

End Class
