Imports System.IO
Imports System.IO.Compression
Imports GaldeLio.Common6
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadPlayoutBackup6
Imports GaldeLio.MyriadSyncCore6
Imports Xunit

''' <summary>The Playout Backup engine and provider backing a media store up to disk destinations.</summary>
<Collection("BackupAppContext")>
Public Class BackupProviderTests
  Implements IDisposable

  ''' <summary>
  ''' Unique per test instance; the destination folder "dest" is the only backup target unless a
  ''' test adds another.
  ''' </summary>
  Private ReadOnly _root As String = Path.Combine(Path.GetTempPath(), "bk" & Guid.NewGuid().ToString("N"))
  Private ReadOnly _dest As String = Path.Combine(_root, "dest")
  Private _db As MyriadDatabase
  Private _engine As BackupEngine
  Private _settings As PlayoutBackupSettings

  ''' <summary>
  ''' Opens a database in a folder-based connection under the root and sets up one disk destination.
  ''' Media ids 1 to 100 and every jingle are backed up. Writes happen at once and deletes wait 3
  ''' seconds. AutoStart is off, so each test calls StartupAsync itself.
  ''' </summary>
  Public Sub New()
    Directory.CreateDirectory(_dest)
    Dim locations As New SharedSettings.FileLocationsClass With {.SqlConnectionSettings = New SqlConnectionSettings(Path.Combine(_root, "db")), .Logs = Path.Combine(_root, "logs")}
    _db = New MyriadDatabase(Nothing, locations, Nothing)
    Directory.CreateDirectory(Path.Combine(locations.SqlConnectionSettings.ConnectionString, "Myriad"))
    _db.OpenDatabaseAsync("Myriad", locations.SqlConnectionSettings.ConnectionString, New OpenDatabaseParams(False, True)).Wait()
    _settings = New PlayoutBackupSettings With {.TempFolder = Path.Combine(_root, "temp"), .WriteDelaySeconds = 0, .DeleteDelaySeconds = 3, .AutoStart = False}
    _settings.FileSystems.Add(New DiskFileSystem With {.Settings = New DiskFileSystemSettings With {.Path = _dest}})
    _settings.MediaSyncItems.Add(New MediaSyncGroupMediaRange With {.MediaStartID = 1, .MediaEndID = 100})
    _settings.MediaSyncItems.Add(New MediaSyncGroupMediaType With {.MediaItemType = MediaItemTypes.Jingle})
    _engine = New BackupEngine(False) With {.MyriadDatabase = _db, .Settings = _settings, .BackupProvider = New PlayoutBackupSyncProvider With {.Settings = _settings}}
    ' BackupAppContext.Current is process-wide; the "BackupAppContext" collection keeps the
    ' classes that set it from running in parallel.
    BackupAppContext.Current = New BackupAppContext With {.BackupEngine = _engine}
  End Sub

  ''' <summary>
  ''' Shutdown runs even for a test that has already shut down. An IOException from deleting the
  ''' root is swallowed so cleanup can't fail the test.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose
    _engine.ShutdownAsync().Wait()
    Try
      Directory.Delete(_root, True)
    Catch ex As IOException
    End Try
  End Sub

  ''' <summary>
  ''' Writes "{id}.wav" into the media folder and an item record that names it as content, with a
  ''' modified time five minutes in the past.
  ''' </summary>
  Private Sub AddMedia(id As Integer, type As MediaItemTypes, Optional content As String = "audio")
    File.WriteAllText(Path.Combine(_db.Media.MediaFolder, $"{id}.wav"), content)
    _db.Media.WriteItem(New MediaItem With {.MediaId = id, .Title = $"Item {id}", .ItemType = type, .ContentFile = $"{id}.wav", .LastModifiedDateTime = Date.UtcNow.AddMinutes(-5)})
  End Sub

  ''' <summary>
  ''' The path where a backup is expected: Myriad6\Media\{id}.zip under the given destination, or
  ''' _dest by default.
  ''' </summary>
  Private Function Backup(id As Integer, Optional dest As String = Nothing) As String
    Return Path.Combine(If(dest, _dest), "Myriad6", "Media", $"{id}.zip")
  End Function

  ''' <summary>
  ''' Polls every 200 ms. It returns False once the deadline passes instead of throwing, so callers
  ''' assert on the result.
  ''' </summary>
  Private Shared Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 25) As Boolean
    Dim until = Date.UtcNow.AddSeconds(seconds)
    Do Until condition()
      If Date.UtcNow > until Then Return False
      Threading.Thread.Sleep(200)
    Loop
    Return True
  End Function

  <Fact>
  Public Sub Start_BacksUpGroupItems_ThenOnlyTheChangedOne_AndShutdownStopsTheLoop()
    Directory.CreateDirectory(_db.Media.MediaFolder)
    ' Item 5 is in the 1 to 100 range, 500 is outside it but a jingle, and 600 is neither. Only 5
    ' and 500 may be backed up.
    AddMedia(5, MediaItemTypes.Song)
    AddMedia(500, MediaItemTypes.Jingle)
    AddMedia(600, MediaItemTypes.Song)
    _engine.StartupAsync(True).Wait()

    Assert.True(WaitFor(Function() File.Exists(Backup(5)) AndAlso File.Exists(Backup(500))))
    Assert.False(File.Exists(Backup(600)))
    ' Each zip must hold the item record as "item.json" and its content under "content/".
    Using zip = ZipFile.OpenRead(Backup(5))
      Assert.NotNull(zip.GetEntry("item.json"))
      Assert.NotNull(zip.GetEntry("content/5.wav"))
    End Using
    ' Kept to prove the unchanged jingle is not rewritten when item 5 changes.
    Dim unchangedTime = File.GetLastWriteTimeUtc(Backup(500))

    Dim item = _db.Media.ReadItem(5, False)
    item.LastModifiedDateTime = Date.UtcNow
    _db.Media.WriteItem(item)
    ' The backup's write time must follow the item's new modified time, either exactly or as
    ' RoundUpToSecond gives it.
    Assert.True(WaitFor(Function() File.GetLastWriteTimeUtc(Backup(5)) = RoundUpToSecond(item.LastModifiedDateTime.Value) OrElse File.GetLastWriteTimeUtc(Backup(5)) = item.LastModifiedDateTime.Value))
    Assert.Equal(unchangedTime, File.GetLastWriteTimeUtc(Backup(500)))

    ' After shutdown the provider must report Stopped. Item 7 is then added and six seconds pass,
    ' and no backup may appear, which shows the loop has ended.
    _engine.ShutdownAsync().Wait()
    Assert.Equal(SyncProviderStatusEnum.Stopped, _engine.BackupProvider.Status)
    AddMedia(7, MediaItemTypes.Song)
    Threading.Thread.Sleep(6000)
    Assert.False(File.Exists(Backup(7)))
  End Sub

  <Fact>
  Public Sub DeletedItem_IsRecycleDeletedAfterTheDeleteDelay()
    Directory.CreateDirectory(_db.Media.MediaFolder)
    AddMedia(9, MediaItemTypes.Song)
    _engine.StartupAsync(True).Wait()
    Assert.True(WaitFor(Function() File.Exists(Backup(9))))

    ' Taken just before the delete. The backup must vanish no sooner than DeleteDelaySeconds (3)
    ' later, and it must end up in the destination's recycle folder.
    Dim deletedAt = Date.UtcNow
    Assert.True(_db.Media.DeleteItemAsync(9, Nothing, False).Result)
    Assert.True(WaitFor(Function() Not File.Exists(Backup(9))))
    Assert.True((Date.UtcNow - deletedAt).TotalSeconds >= _settings.DeleteDelaySeconds)
    Assert.True(File.Exists(Path.Combine(_dest, DiskFileSystem.RECYCLE_FOLDER, "Myriad6", "Media", "9.zip")))
  End Sub

  <Fact>
  Public Sub SqlBackups_AreCopiedAndRenamed_LeavingOutTheIgnoredNames()
    Dim source = Path.Combine(_root, "sql")
    Directory.CreateDirectory(source)
    ' The expected result is "A-1-D-2.Station.bak" copied as "D_Station.bak" and "Keep.bak" kept.
    ' "Skip.bak" is dropped by the ignore list and "notes.txt" by not being a backup.
    For Each name In {"A-1-D-2.Station.bak", "Keep.bak", "Skip.bak", "notes.txt"}
      File.WriteAllText(Path.Combine(source, name), name)
    Next
    _settings.TransferDBBackups = True
    _settings.TransferDBBackupsSourcePath = source
    ' The ignore list is read from this machine-wide registry value as names separated by "|". The
    ' Finally removes the value so it can't affect later runs.
    Const KEY = "SOFTWARE\WOW6432Node\GaldeLio\Profiles\(Shared)\Myriad v6\PlayoutBackup"
    Using k = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(KEY)
      k.SetValue("IgnoreSqlBackupNames", "Skip|Other")
    End Using
    Try
      _engine.StartupAsync(True).Wait()
      ' SQL backups land in a folder named after the upper-cased machine name.
      Dim folder = Path.Combine(_dest, "Myriad6", "SqlBackups", Environment.MachineName.ToUpper)
      Assert.True(WaitFor(Function() File.Exists(Path.Combine(folder, "D_Station.bak")) AndAlso File.Exists(Path.Combine(folder, "Keep.bak"))))
      Assert.Equal({"D_Station.bak", "Keep.bak"}, Directory.GetFiles(folder).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n).ToArray)
    Finally
      Using k = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(KEY, True)
        k?.DeleteValue("IgnoreSqlBackupNames", False)
      End Using
    End Try
  End Sub

  <Fact>
  Public Sub UnreachableDestination_RecordsAnError_AndTheOthersStillGetTheFiles()
    ' Adds a second destination whose folder never exists. The first destination must still get
    ' the file, the missing folder must not be created, and the error must reach both a database
    ' notification and the engine log.
    Dim missing = Path.Combine(_root, "missing")
    _settings.FileSystems.Add(New DiskFileSystem With {.Settings = New DiskFileSystemSettings With {.Path = missing}})
    Directory.CreateDirectory(_db.Media.MediaFolder)
    AddMedia(3, MediaItemTypes.Song)
    _engine.StartupAsync(True).Wait()

    Assert.True(WaitFor(Function() File.Exists(Backup(3))))
    Assert.False(Directory.Exists(missing))
    Assert.True(WaitFor(Function() _db.NotificationManager.Triggered.Any(Function(n) n.Value.FallbackInformation.Contains(missing))))
    Assert.Contains(_engine.SharedLogging.Items.ToList, Function(i) i.Message.StartsWith("Error") AndAlso i.Message.Contains(missing))
  End Sub

  <Fact>
  Public Sub ItemUndeletedWithinTheDeleteDelay_KeepsItsBackup()
    Directory.CreateDirectory(_db.Media.MediaFolder)
    AddMedia(12, MediaItemTypes.Song)
    _engine.StartupAsync(True).Wait()
    Assert.True(WaitFor(Function() File.Exists(Backup(12))))

    ' The item is deleted and then undeleted one second later, within the 3-second delete delay.
    ' Sleeping 3 + 12 = 15 seconds gives any pending delete time to run, yet the backup must stay
    ' and nothing may reach the recycle folder.
    Assert.True(_db.Media.DeleteItemAsync(12, Nothing, False).Result)
    Threading.Thread.Sleep(1000)
    Dim item = _db.Media.ReadItem(12, True)
    item.IsDeleted = False
    item.LastModifiedDateTime = Date.UtcNow
    _db.Media.WriteItem(item)
    Threading.Thread.Sleep((_settings.DeleteDelaySeconds + 12) * 1000)
    Assert.True(File.Exists(Backup(12)))
    Assert.False(File.Exists(Path.Combine(_dest, DiskFileSystem.RECYCLE_FOLDER, "Myriad6", "Media", "12.zip")))
  End Sub

  <Fact>
  Public Sub StopThenStart_BacksUpWhatChangedMeanwhile_AndClearsTheOldTransportFiles()
    Directory.CreateDirectory(_db.Media.MediaFolder)
    AddMedia(20, MediaItemTypes.Song)
    _engine.StartupAsync(True).Wait()
    Assert.True(WaitFor(Function() File.Exists(Backup(20))))
    _engine.ShutdownAsync().Wait()
    ' Transport files left in the temp folder by the first run; after the restart every one of
    ' them must be gone.
    Dim firstRunTempFiles = Directory.GetFiles(_settings.TempFolder)
    Assert.NotEmpty(firstRunTempFiles)

    AddMedia(21, MediaItemTypes.Song)
    _engine.StartupAsync(True).Wait()
    ' The provider must be Started again after a stop, and item 21, added while stopped, must then
    ' be backed up.
    Assert.Equal(SyncProviderStatusEnum.Started, _engine.BackupProvider.Status)
    Assert.True(WaitFor(Function() File.Exists(Backup(21))))
    Assert.DoesNotContain(firstRunTempFiles, AddressOf File.Exists)
  End Sub

  <Fact>
  Public Sub RestoreMedia_PutsABackedUpItemBackWithItsData()
    Directory.CreateDirectory(_db.Media.MediaFolder)
    AddMedia(8, MediaItemTypes.Song, "data of 8")
    _engine.StartupAsync(True).Wait()
    Assert.True(WaitFor(Function() File.Exists(Backup(8))))
    _engine.ShutdownAsync().Wait()
    ' Removing the item's record and content file forces the restore to recreate both from
    ' "8.zip".
    File.Delete(Path.Combine(_db.Media.MediaFolder, "8.json"))
    File.Delete(Path.Combine(_db.Media.MediaFolder, "8.wav"))

    Dim provider = _engine.BackupProvider
    Dim disk = _settings.FileSystems(0)
    ' ReadBackedUpMediaAsync lists the backups on the first destination, and RestoreMediaAsync
    ' returns how many it restored. The title and content read back prove both came from the zip.
    Dim found = provider.ReadBackedUpMediaAsync(disk).Result
    Assert.Equal({"8.zip"}, found.Select(Function(i) i.Name).ToArray)
    Assert.Equal(1, provider.RestoreMediaAsync(disk, found).Result)
    Dim item = _db.Media.ReadItem(8, False)
    Assert.Equal("Item 8", item.Title)
    Assert.Equal("data of 8", File.ReadAllText(Path.Combine(_db.Media.MediaFolder, item.ContentFile)))
  End Sub

End Class
