' Stand-in for GaldeLio.MyriadDatabaseCore6's database (the Myriad SQL database can't be had):
' a database is a folder, <connection string folder>\<database name>, holding the stores' files.
Partial Public Class MyriadDatabase
  Public ReadOnly Property FileLocations As FileLocationsClass
  Public Property DatabaseName As String
  Public Property DataFolder As String
  ''' <summary>The highest media ID the store takes.</summary>
  Public ReadOnly Property MaxMediaId As Integer = 99999999
  Public ReadOnly Property Media As New MyriadMedia(Me)
  Public ReadOnly Property NotificationManager As New Notifications.NotificationManager(Me)

  Public Sub New(owner As Object, fileLocations As FileLocationsClass, directoryDatabase As Directory6.DirectoryDatabase)
    Me.FileLocations = fileLocations
  End Sub

  Public Function OpenDatabaseAsync(databaseName As String, connectionString As String, params As OpenDatabaseParams) As Task(Of Boolean)
    Me.DatabaseName = databaseName
    DataFolder = IO.Path.Combine(connectionString, databaseName)
    IO.Directory.CreateDirectory(DataFolder)
    Return Task.FromResult(True)
  End Function
End Class
