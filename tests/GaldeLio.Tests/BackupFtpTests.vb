Imports System.IO
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadPlayoutBackup6
Imports GaldeLio.MyriadSyncCore6
Imports Xunit

''' <summary>The Playout Backup backing up to an FTP destination (a loopback FTP server).</summary>
<Collection("BackupAppContext")>
Public Class BackupFtpTests

  <Fact>
  Public Sub Start_BacksUpAnItemToAnFtpDestination()
    ' Everything this test creates lives under one unique temporary root, which the Finally
    ' deletes after the engine shuts down.
    Dim root = Path.Combine(Path.GetTempPath(), "bkftp" & Guid.NewGuid().ToString("N"))
    Dim ftpRoot = Path.Combine(root, "ftp")
    Directory.CreateDirectory(ftpRoot)
    Using ftp As New LoopbackFtpServer(ftpRoot)
      ' The connection string here is a folder path. A "Myriad" subfolder must exist inside it
      ' before the database of that name is opened there.
      Dim locations As New SharedSettings.FileLocationsClass With {.SqlConnectionSettings = New Common6.SqlConnectionSettings(Path.Combine(root, "db")), .Logs = Path.Combine(root, "logs")}
      Dim db As New MyriadDatabase(Nothing, locations, Nothing)
      Directory.CreateDirectory(Path.Combine(locations.SqlConnectionSettings.ConnectionString, "Myriad"))
      db.OpenDatabaseAsync("Myriad", locations.SqlConnectionSettings.ConnectionString, New OpenDatabaseParams(False, True)).Wait()
      Directory.CreateDirectory(db.Media.MediaFolder)
      File.WriteAllText(Path.Combine(db.Media.MediaFolder, "4.wav"), "audio")
      ' Media id 4 falls inside the 1 to 10 range added below, so it is the item the engine is
      ' expected to back up.
      db.Media.WriteItem(New MediaItem With {.MediaId = 4, .ContentFile = "4.wav", .LastModifiedDateTime = Date.UtcNow.AddMinutes(-1)})
      Dim settings As New PlayoutBackupSettings With {.TempFolder = Path.Combine(root, "temp"), .WriteDelaySeconds = 0}
      ' The host carries a path after the address. The expected file lies under ftpRoot\backup, so
      ' "/backup" acts as the destination folder on the server.
      settings.FileSystems.Add(New FTPFileSystem(New FTPFileSystemSettings With {.Host = "127.0.0.1/backup", .Port = ftp.Port, .UserName = "anonymous", .Password = "backup@example.com"}))
      settings.MediaSyncItems.Add(New MediaSyncGroupMediaRange With {.MediaStartID = 1, .MediaEndID = 10})
      Dim engine As New BackupEngine(False) With {.MyriadDatabase = db, .Settings = settings, .BackupProvider = New PlayoutBackupSyncProvider With {.Settings = settings}}
      ' BackupAppContext.Current is process-wide, which is why this class shares the
      ' "BackupAppContext" collection: xUnit doesn't run its members in parallel.
      BackupAppContext.Current = New BackupAppContext With {.BackupEngine = engine}
      Try
        engine.StartupAsync(True).Wait()
        Dim backup = Path.Combine(ftpRoot, "backup", "Myriad6", "Media", "4.zip")
        Dim until = Date.UtcNow.AddSeconds(25)
        ' The backup runs in the background after StartupAsync returns. The loop polls every 200
        ' ms, for up to 25 seconds, for a non-empty "4.zip".
        Do Until File.Exists(backup) AndAlso New FileInfo(backup).Length > 0 OrElse Date.UtcNow > until
          Threading.Thread.Sleep(200)
        Loop
        Assert.True(File.Exists(backup), String.Join(vbLf, engine.SharedLogging.Items))
      Finally
        ' The engine is shut down before the root is deleted, so it no longer writes there.
        engine.ShutdownAsync().Wait()
        Directory.Delete(root, True)
      End Try
    End Using
  End Sub

End Class
