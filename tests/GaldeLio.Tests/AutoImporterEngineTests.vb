Imports System.IO
Imports GaldeLio.Common6
Imports GaldeLio.MyriadAutoImporter6
Imports GaldeLio.MyriadAutoImporter6.AutoImporter
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups
Imports Xunit

''' <summary>
''' Each test gets a fresh instance with its own temporary root, holding a new database under "Db"
''' and a source folder under "in". Groups, media and files therefore never carry over between
''' tests, and Dispose deletes the whole root.
''' </summary>
Public Class AutoImporterEngineTests
  Implements IDisposable

  ''' <summary>
  ''' The Guid "N" format gives 32 hex digits without hyphens, so concurrent or leftover runs never
  ''' share a folder.
  ''' </summary>
  Private ReadOnly _Root As String = Path.Combine(Path.GetTempPath(), "AutoImporterTests_" & Guid.NewGuid().ToString("N"))
  Private ReadOnly _Source As String = Path.Combine(_Root, "in")
  Private _Db As MyriadDatabase

  Public Sub New()
    ' The "Db" folder must exist before OpenDatabaseAsync opens the database of that name under
    ' the root.
    Directory.CreateDirectory(Path.Combine(_Root, "Db"))
    _Db = New MyriadDatabase(Nothing, New SharedSettings.FileLocationsClass, Nothing)
    ' .Result blocks the constructor until the open finishes, and the assertion stops the test
    ' early if the database can't be opened.
    Assert.True(_Db.OpenDatabaseAsync("Db", _Root, New OpenDatabaseParams(True, True)).Result)
    ' ImporterEvents.Default is shared by every test, so its list is emptied here. The Contains
    ' checks then see only this test's events.
    ImporterEvents.Default.ItemList.Clear()
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Directory.Delete(_Root, True)
  End Sub

  ''' <summary>
  ''' Writes each named file into the source folder with its own name as content, then stores one
  ''' enabled or disabled group named "News" that watches that folder for "*.wav". It then binds the
  ''' shared engine to this database and loads the stored groups into engine.Groups. Init must come
  ''' before LoadSettingsAsync, and watching starts only after the groups are loaded.
  ''' </summary>
  Private Function StartEngine(enabled As Boolean, ParamArray files As String()) As AutoImportEngine
    Directory.CreateDirectory(_Source)
    For Each f In files
      File.WriteAllText(Path.Combine(_Source, f), f)
    Next
    Dim group = _Db.ImporterGroupStorage.GetNewImporterGroup()
    group.GroupName = "News"
    group.IsEnabled = enabled
    group.Settings.SourceFolder = _Source
    group.Settings.FileMask = "*.wav"
    Assert.True(GeneralCode.IsSuccess(_Db.ImporterGroupStorage.WriteImporterGroupAsync(group, Nothing).Result))
    ' AutoImportEngine.Current is a single shared instance, so Init is what rebinds it to each
    ' test's database.
    Dim engine = AutoImportEngine.Current
    engine.Init(_Db, "", True)
    engine.LoadSettingsAsync(True).Wait()
    engine.StartWatchingForSettingsChangesAsync().Wait()
    Return engine
  End Function

  Private Function MediaFiles() As String()
    ' Returns the sorted names of the wav files in the media folder, or an empty array when the
    ' media folder doesn't exist yet because nothing has been imported.
    Return If(Directory.Exists(_Db.Media.MediaFolder), Directory.GetFiles(_Db.Media.MediaFolder, "*.wav").Select(AddressOf Path.GetFileName).OrderBy(Function(f) f).ToArray(), {})
  End Function

  <Fact>
  Public Sub FolderGroup_ImportsMatchingFilesAsMediaItems_AndRecordsEvents()
    ' "notes.txt" doesn't match "*.wav". The expected result is media items 1 and 2, one event
    ' line for each import, and LastSuccessfulImportMediaId equal to 2, the last id given.
    Dim engine = StartEngine(True, "a.wav", "b.wav", "notes.txt")
    engine.CheckGroupsAsync().Wait()
    Assert.Equal({"1.wav", "2.wav"}, MediaFiles())
    Assert.Equal(2, engine.Groups(0).LastSuccessfulImportMediaId)
    Assert.Contains(ImporterEvents.Default.ItemList, Function(e) e.FormattedMessage = "News: Imported 'a.wav' as media item 1")
    Assert.Contains(ImporterEvents.Default.ItemList, Function(e) e.FormattedMessage = "News: Imported 'b.wav' as media item 2")
  End Sub

  <Fact>
  Public Sub ImportedFile_IsNotImportedAgain_AfterTheGroupsAreReadBack()
    Dim engine = StartEngine(True, "a.wav")
    engine.CheckGroupsAsync().Wait()
    ' The groups are read back from the store between the two checks. The record of imported files
    ' must survive that reload, so the second check may not add "2.wav".
    engine.LoadSettingsAsync(True).Wait()
    engine.CheckGroupsAsync().Wait()
    Assert.Equal({"1.wav"}, MediaFiles())
    ' A LastCheckedDateUtc still at Date.MinValue would mean no check was ever recorded.
    Assert.NotEqual(Date.MinValue, engine.Groups(0).LastCheckedDateUtc)
  End Sub

  <Fact>
  Public Sub FtpGroup_DownloadsAndImportsTheMatchingFiles()
    Dim ftpRoot = Path.Combine(_Root, "ftp")
    Directory.CreateDirectory(Path.Combine(ftpRoot, "in"))
    File.WriteAllText(Path.Combine(ftpRoot, "in", "a.wav"), "audio")
    File.WriteAllText(Path.Combine(ftpRoot, "in", "notes.txt"), "notes")
    ' The server serves ftpRoot, so "/in" maps to ftpRoot\in. The live group is switched to FTP
    ' after StartEngine, and no local source files are written.
    Using ftp As New LoopbackFtpServer(ftpRoot)
      Dim engine = StartEngine(True)
      With engine.Groups(0).Settings
        .SourceType = GroupSettings.SourceTypeEnum.Ftp
        .FtpServer = "127.0.0.1"
        .FtpPort = ftp.Port
        .SourceFolder = "/in"
        .Username = "anonymous"
        .Password = "importer@example.com"
      End With
      engine.CheckGroupsAsync().Wait()
      ' The failure message joins every recorded importer event with line feeds, to show why
      ' nothing arrived.
      Assert.True(MediaFiles().SequenceEqual({"1.wav"}), String.Join(vbLf, ImporterEvents.Default.ItemList.Select(Function(e) e.FormattedMessage)))
      ' The content "audio" proves the bytes were downloaded from the server folder.
      Assert.Equal("audio", File.ReadAllText(Path.Combine(_Db.Media.MediaFolder, "1.wav")))
    End Using
  End Sub

  <Fact>
  Public Sub DuplicatedGroup_ImportsTheSourceFilesAgain_UnderItsOwnGuid()
    Dim engine = StartEngine(True, "a.wav")
    engine.CheckGroupsAsync().Wait()
    ' The stored group is read back and its Reference cleared to 0, so the write stores it as a
    ' second group. Because the copy's Guid differs from the original's, "a.wav" is expected to be
    ' imported again as item 2.
    Dim copy = _Db.ImporterGroupStorage.ReadImporterGroupAsync(engine.Groups(0).Reference, True, True).Result
    copy.Reference = 0
    Assert.True(GeneralCode.IsSuccess(_Db.ImporterGroupStorage.WriteImporterGroupAsync(copy, Nothing).Result))
    engine.AddImporterGroup(copy)
    engine.CheckGroupsAsync().Wait()
    Assert.Equal({"1.wav", "2.wav"}, MediaFiles())
    Assert.NotEqual(engine.Groups(0).Guid, copy.Guid)
  End Sub

  <Fact>
  Public Sub MissingSourceFolder_LogsAnError_AndImportsNothing()
    Dim engine = StartEngine(True)
    ' The folder is removed after the group is stored, so the check meets the missing source
    ' rather than the setup.
    Directory.Delete(_Source)
    engine.CheckGroupsAsync().Wait()
    Assert.Empty(MediaFiles())
    ' The error must appear both in the shared event list, including the source path, and in the
    ' group's own log.
    Assert.Contains(ImporterEvents.Default.ItemList, Function(e) e.FormattedMessage.StartsWith("News: Error checking the source") AndAlso e.FormattedMessage.Contains(_Source))
    Assert.Contains(engine.Groups(0).Logging.Items, Function(i) i.Message.Contains("can't be found"))
  End Sub

  <Fact>
  Public Sub DisabledGroup_ImportsNothing_UntilEnabled()
    Dim engine = StartEngine(False, "a.wav")
    engine.CheckGroupsAsync().Wait()
    Assert.Empty(MediaFiles())
    ' Enabling the live group object is enough for the next check to import, and the final read
    ' shows the change also reached the store.
    engine.Groups(0).IsEnabled = True
    engine.CheckGroupsAsync().Wait()
    Assert.Equal({"1.wav"}, MediaFiles())
    Assert.True(_Db.ImporterGroupStorage.ReadImporterGroupAsync(engine.Groups(0).Reference, False, True).Result.IsEnabled)
  End Sub

  <Fact>
  Public Sub EditedGroup_IsNotOverwrittenByTheEngine_AndKeepsItsImportedFiles()
    Dim engine = StartEngine(True, "a.wav")
    Dim live = engine.Groups(0)
    ' This copy is read from the store before the first check, so it lacks whatever the engine
    ' writes back during that check.
    Dim edited = _Db.ImporterGroupStorage.ReadImporterGroupAsync(live.Reference, True, True).Result
    engine.CheckGroupsAsync().Wait()
    ' Watching is stopped so the engine can't pick up the stored edit on its own before
    ' ReplaceGroup swaps in the copy.
    engine.StopWatchingForSettingsChanges()
    edited.Settings.FileMask = "*.wav;*.mp3"
    Assert.True(GeneralCode.IsSuccess(_Db.ImporterGroupStorage.WriteImporterGroupAsync(edited, Nothing).Result))
    engine.CheckGroupsAsync().Wait()
    ' After the swap, "a.wav" must not be imported a second time, and the stored mask must still
    ' be "*.wav;*.mp3". The engine's own writes must not overwrite the edit.
    engine.ReplaceGroup(live, edited)
    engine.StartWatchingForSettingsChangesAsync().Wait()
    engine.CheckGroupsAsync().Wait()
    Assert.Equal({"1.wav"}, MediaFiles())
    Assert.Equal("*.wav;*.mp3", _Db.ImporterGroupStorage.ReadImporterGroupAsync(live.Reference, True, True).Result.Settings.FileMask)
  End Sub

  <Fact>
  Public Sub GroupEditedInTheStore_ImportsByTheNewMask_AndTheStoreKeepsTheEdit()
    Dim engine = StartEngine(True, "a.wav", "b.mp3")
    engine.CheckGroupsAsync().Wait()
    Dim edited = _Db.ImporterGroupStorage.ReadImporterGroupAsync(engine.Groups(0).Reference, True, True).Result
    edited.Settings.FileMask = "*.mp3"
    Assert.True(GeneralCode.IsSuccess(_Db.ImporterGroupStorage.WriteImporterGroupAsync(edited, Nothing).Result))
    ' This check still runs on the old mask. CheckForSettingsChangesAsync then loads the edit, and
    ' the next check imports "b.mp3" as item 2 while "a.wav" stays item 1.
    engine.CheckGroupsAsync().Wait()
    engine.CheckForSettingsChangesAsync().Wait()
    engine.CheckGroupsAsync().Wait()
    Assert.Equal({"1.wav"}, MediaFiles())
    Assert.True(File.Exists(Path.Combine(_Db.Media.MediaFolder, "2.mp3")))
    Assert.Equal("*.mp3", _Db.ImporterGroupStorage.ReadImporterGroupAsync(edited.Reference, True, True).Result.Settings.FileMask)
  End Sub

  <Fact>
  Public Sub GroupDeletedFromTheStore_StopsImporting()
    Dim engine = StartEngine(True, "a.wav")
    Dim reference = engine.Groups(0).Reference
    ' The group is deleted from the store while the engine still holds it. The first check still
    ' imports "a.wav". After CheckForSettingsChangesAsync, the new "b.wav" is ignored and
    ' engine.Groups is empty.
    Assert.True(_Db.ImporterGroupStorage.DeleteImporterGroupAsync(reference, True).Result)
    engine.CheckGroupsAsync().Wait()
    engine.CheckForSettingsChangesAsync().Wait()
    File.WriteAllText(Path.Combine(_Source, "b.wav"), "b")
    engine.CheckGroupsAsync().Wait()
    Assert.Equal({"1.wav"}, MediaFiles())
    Assert.Empty(engine.Groups)
    Assert.Null(_Db.ImporterGroupStorage.ReadImporterGroupAsync(reference, False, True).Result)
  End Sub

  <Fact>
  Public Sub Settings_RoundTripThroughSaveAndLoadProfile()
    ' A unique profile name keeps this test off any real profile. Loading it first must return
    ' False because nothing has been saved under it.
    Dim profile = "AutoImporterTest_" & Guid.NewGuid().ToString("N")
    Try
      Assert.False(New Settings().LoadProfile(profile, True))
      Dim saved As New Settings With {.ProfileName = profile, .InitialDatabase = "Station A", .StartMinimized = True, .MinimizeToSystemTray = True}
      Assert.True(saved.SaveProfile())
      Dim loaded As New Settings
      Assert.True(loaded.LoadProfile(profile, True))
      ' A tuple compares all three loaded values in one assertion.
      Assert.Equal(("Station A", True, True), (loaded.InitialDatabase, loaded.StartMinimized, loaded.MinimizeToSystemTray))
    Finally
      ' Removes the profile's local files folder whether or not the assertions passed.
      Dim folder = MyriadMediaEngineCore6.MediaEngCoreShared.GetMyriadLocalFilesDirectory(profile, MyriadMediaEngineCore6.MediaEngCoreShared.MyriadVersionEnum.Myriad6)
      If Directory.Exists(folder) Then Directory.Delete(folder, True)
    End Try
  End Sub

End Class
