Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows.Input
Imports FluentFTP
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups.Storage
Imports GaldeLio.MyriadMediaEngineCore6
Imports Prism.Commands

Namespace AutoImporter

  ''' <summary>
  ''' The import engine. It holds the importer groups read from the database and, while running,
  ''' checks every enabled group's source each CHECK_INTERVAL: files matching the group's masks that
  ''' it hasn't imported yet become media items of the group's destination type and range.
  ''' </summary>
  Public Class AutoImportEngine

    ''' <summary>
    ''' The one engine instance; Init must run before LoadSettingsAsync or StartupAsync because both
    ''' use the database it stores.
    ''' </summary>
    Public Shared ReadOnly Property Current As New AutoImportEngine

    ''' <summary>
    ''' The wait after each pass, so passes start 30 seconds plus the previous pass's own duration
    ''' apart.
    ''' </summary>
    Private Shared ReadOnly CHECK_INTERVAL As TimeSpan = TimeSpan.FromSeconds(30)
    Private Const DROPBOX_APP_KEY As String = "YOUR_DROPBOX_APP_KEY"
    Private Const DROPBOX_APP_SECRET As String = "YOUR_DROPBOX_APP_SECRET"

    Private _Database As MyriadDatabase
    Private _LogPath As String
    Private _Silent As Boolean
    Private _Cancel As CancellationTokenSource
    Private _RunTask As Task
    ''' <summary>
    ''' Lets only one CheckGroupsAsync pass run at a time, whether the loop or another caller starts
    ''' it.
    ''' </summary>
    Private ReadOnly _CheckLock As New SemaphoreSlim(1, 1)
    ''' <summary>
    ''' Set by StartWatchingForSettingsChangesAsync and cleared by StopWatchingForSettingsChanges;
    ''' it gates both the settings re-read and the state write at the end of each group check.
    ''' </summary>
    Private _Watching As Boolean
    ''' <summary>
    ''' Maps a group reference to the stored copy's LastModifiedUtc as last seen; a different stored
    ''' date means the group was changed elsewhere.
    ''' </summary>
    Private _StoredVersions As New Dictionary(Of Integer, Date)

    ''' <summary>The application log the libraries share, which also takes the final tidy-up line at shutdown.</summary>
    Public ReadOnly Property SharedLogging As AppLog = MediaEngCoreShared.AppLog

    ''' <summary>The groups, which are also the list MainWindow shows.</summary>
    Public ReadOnly Property Groups As ObservableCollection(Of ImporterGroup)
      Get
        ' This is the same collection the window's list shows, so every add, replace or remove
        ' here appears there directly.
        Return GroupsListDataSource.Default.ItemList
      End Get
    End Property

    ''' <summary>
    ''' The log path and silent flag apply to groups added after this call, not to groups already in
    ''' the list.
    ''' </summary>
    Public Sub Init(database As MyriadDatabase, logPath As String, silent As Boolean)
      _Database = database
      _LogPath = logPath
      _Silent = silent
    End Sub

    ''' <summary>(Re)reads every group from the database.</summary>
    Public Async Function LoadSettingsAsync(silent As Boolean) As Task
      ' ToList takes a copy, because RemoveGroup changes Groups during the loop; removing also
      ' detaches each old group's handler.
      For Each g In Groups.ToList()
        RemoveGroup(g)
      Next
      Dim infos = Await _Database.ImporterGroupStorage.ReadImporterGroupInfosAsync(Nothing)
      ' If the group index can't be read, the list stays empty.
      If Not IsSuccess(infos) Then
        LogEvent(Nothing, infos.FailOrExceptionMessage())
        Return
      End If
      For Each info In infos.Result
        ' A group that reads as Nothing is skipped and the remaining groups still load.
        Dim group = Await _Database.ImporterGroupStorage.ReadImporterGroupAsync(info.Reference, False, silent)
        If group IsNot Nothing Then AddImporterGroup(group)
      Next
    End Function

    Public Async Function StartupAsync(silent As Boolean) As Task
      _Cancel = New CancellationTokenSource
      ' Takes the stored versions before the loop starts, so the first settings check compares
      ' against the state at startup.
      Await StartWatchingForSettingsChangesAsync()
      SharedLogging.Add(AppLogItemStruct.SourceTypeEnum.General, "AutoImporter", $"Started with {Groups.Count} groups")
      ' Not awaited: the loop runs until ShutdownAsync cancels it, and the task is kept so
      ' shutdown can wait for it.
      _RunTask = RunAsync(_Cancel.Token)
    End Function

    Public Async Function ShutdownAsync() As Task
      StopWatchingForSettingsChanges()
      ' Cancelling interrupts only the delay between passes; a pass already running finishes,
      ' since CheckGroupsAsync takes no token.
      _Cancel?.Cancel()
      If _RunTask IsNot Nothing Then Await _RunTask
      _RunTask = Nothing
      SharedLogging.Add(AppLogItemStruct.SourceTypeEnum.General, "AutoImporter", "Stopped")
    End Function

    Private Async Function RunAsync(token As CancellationToken) As Task
      ' The first pass runs at once; cancelling the delay throws OperationCanceledException and
      ' ends the loop, while other errors are reported and the loop goes on.
      Do
        Try
          Await CheckGroupsAsync()
          If _Watching Then Await CheckForSettingsChangesAsync()
          Await Task.Delay(CHECK_INTERVAL, token)
        Catch ex As OperationCanceledException
          Exit Do
        Catch ex As Exception
          ReportError("checking the importer groups", ex, True)
        End Try
      Loop Until token.IsCancellationRequested
    End Function

#Region "Groups"

    Public Sub AddImporterGroup(group As ImporterGroup)
      ' A group read from storage may arrive without a logging view model; the log file is set up
      ' only after it exists.
      If group.Logging Is Nothing Then group.SetupLoggingViewModel()
      If _LogPath > "" Then group.Logging.SetupLogging(_LogPath, $"AutoImporter Group {group.Reference}", AppLog.FileFlags.LogToFile Or AppLog.FileFlags.DailyFiles, _Silent)
      ' The handler writes the group back to storage whenever its IsEnabled flag changes.
      AddHandler group.PropertyChanged, AddressOf Group_PropertyChanged
      Groups.Add(group)
    End Sub

    Public Sub ReplaceGroup(oldGroup As ImporterGroup, newGroup As ImporterGroup)
      Dim index = Groups.IndexOf(oldGroup)
      ' If the old group isn't in the list, the new one is simply added.
      If index < 0 Then
        AddImporterGroup(newGroup)
        Return
      End If
      ' Detaching the handler keeps IsEnabled changes on the replaced instance from being written
      ' to storage.
      RemoveHandler oldGroup.PropertyChanged, AddressOf Group_PropertyChanged
      ' The live group knows best which files it has imported (a re-read copy may be older).
      newGroup.ImportedFiles = oldGroup.ImportedFiles
      If newGroup.Logging Is Nothing Then newGroup.SetupLoggingViewModel()
      AddHandler newGroup.PropertyChanged, AddressOf Group_PropertyChanged
      ' Setting by index keeps the group's position in the list.
      Groups(index) = newGroup
    End Sub

    Public Sub RemoveGroup(group As ImporterGroup)
      RemoveHandler group.PropertyChanged, AddressOf Group_PropertyChanged
      Groups.Remove(group)
    End Sub

    ''' <summary>Enabling or disabling a group starts or stops its checks; the flag is stored.</summary>
    Private Async Sub Group_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
      ' Only IsEnabled causes a write; every other property change is ignored here.
      If e.PropertyName <> NameOf(ImporterGroup.IsEnabled) Then Return
      Dim group = DirectCast(sender, ImporterGroup)
      LogEvent(group, If(group.IsEnabled, "Started", "Stopped"))
      Dim result = Await _Database.ImporterGroupStorage.WriteImporterGroupAsync(group, Nothing)
      If IsSuccess(result) Then
        ' The next settings check then compares against the version written here rather than the
        ' one read before.
        _StoredVersions(group.Reference) = group.LastModifiedUtc
      Else
        LogEvent(group, result.FailOrExceptionMessage())
      End If
    End Sub

#End Region

#Region "Settings changes"

    Public Sub StopWatchingForSettingsChanges()
      ' Only the flag is cleared; nothing is cancelled, but the next settings check and
      ' end-of-check write see it and skip.
      _Watching = False
    End Sub

    Public Async Function StartWatchingForSettingsChangesAsync() As Task
      Dim infos = Await _Database.ImporterGroupStorage.ReadImporterGroupInfosAsync(Nothing)
      ' If the read fails, the previous versions are kept and watching still starts.
      If IsSuccess(infos) Then _StoredVersions = infos.Result.ToDictionary(Function(i) i.Reference, Function(i) i.LastModifiedUtc)
      _Watching = True
    End Function

    ''' <summary>Re-reads the groups whose stored copy changed, adds new ones and drops deleted ones.</summary>
    Public Async Function CheckForSettingsChangesAsync() As Task
      Dim infos = Await _Database.ImporterGroupStorage.ReadImporterGroupInfosAsync(Nothing)
      ' Watching is tested again after the await, since it may have been switched off while the
      ' read ran.
      If Not IsSuccess(infos) OrElse Not _Watching Then Return
      For Each info In infos.Result
        Dim known As Date
        ' A reference that isn't in the dictionary counts as new; for example, a known date of
        ' 10:00 against a stored 10:05 causes a re-read.
        If _StoredVersions.TryGetValue(info.Reference, known) AndAlso known = info.LastModifiedUtc Then Continue For
        Dim stored = Await _Database.ImporterGroupStorage.ReadImporterGroupAsync(info.Reference, False, True)
        ' An unreadable group is skipped, and because the versions are replaced at the end it
        ' isn't retried until its stored date changes again.
        If stored Is Nothing Then Continue For
        Dim live = Groups.FirstOrDefault(Function(g) g.Reference = info.Reference)
        If live Is Nothing Then
          AddImporterGroup(stored)
        Else
          ' Carrying over the logging objects keeps the group's log and view; ReplaceGroup also
          ' carries over ImportedFiles.
          stored.Logging = live.Logging
          stored.LoggingViewModel = live.LoggingViewModel
          ReplaceGroup(live, stored)
        End If
        LogEvent(stored, "Settings changed, group re-read")
      Next
      ' Any live group whose reference is missing from the index is removed; ToList is needed
      ' because RemoveGroup changes Groups.
      For Each live In Groups.Where(Function(g) Not infos.Result.Any(Function(i) i.Reference = g.Reference)).ToList()
        RemoveGroup(live)
        LogEvent(live, "Deleted from the database, group stopped")
      Next
      ' Rebuilt from the whole index, so deleted groups drop out and skipped groups count as seen.
      _StoredVersions = infos.Result.ToDictionary(Function(i) i.Reference, Function(i) i.LastModifiedUtc)
    End Function

#End Region

#Region "Importing"

    Private Class SourceFile
      Public Property FullName As String
      Public Property Name As String
      Public Property ModifiedUtc As Date
      Public ReadOnly Property Key As String
        Get
          ' The key is the path plus the modification ticks, so a file rewritten under the same
          ' path gets a new key and is imported again.
          Return $"{FullName}|{ModifiedUtc.Ticks}"
        End Get
      End Property
    End Class

    ''' <summary>Checks every enabled group once.</summary>
    Public Async Function CheckGroupsAsync() As Task
      Await _CheckLock.WaitAsync()
      Try
        ' Groups are checked one after another over a snapshot, so groups added or removed during
        ' the pass don't disturb the loop.
        For Each group In Groups.Where(Function(g) g.IsEnabled).ToList()
          Await CheckGroupAsync(group)
        Next
      Finally
        _CheckLock.Release()
      End Try
    End Function

    Private Async Function CheckGroupAsync(group As ImporterGroup) As Task
      Dim s = group.Settings
      Dim ftp As AsyncFtpClient = Nothing
      ' Downloads a remote source file (FTP or cloud) to a local temp copy: (local file, remote path).
      Dim download As Func(Of String, String, Task) = Nothing
      Try
        Dim files As List(Of SourceFile)
        ' Nas lists the folder directly on a pool thread; the FTP, Dropbox and other cloud sources
        ' set download, so their files are copied to a temp file before import.
        Select Case s.SourceType
          Case GroupSettings.SourceTypeEnum.Nas
            files = Await Task.Run(Function() ListFolder(s))
          Case GroupSettings.SourceTypeEnum.Ftp
            ftp = New AsyncFtpClient(s.FtpServer, s.Username, s.Password, s.FtpPort)
            Await ftp.Connect()
            ' Lists recursively only when subfolders are included, and keeps file entries that
            ' match the masks.
            files = (Await ftp.GetListing(s.SourceFolder, If(s.IncludeSubDirectories, FtpListOption.Recursive, FtpListOption.Auto))).
              Where(Function(i) i.Type = FtpObjectType.File AndAlso MatchesMask(i.Name, s.FileMask)).
              Select(Function(i) New SourceFile With {.FullName = i.FullName, .Name = i.Name, .ModifiedUtc = i.Modified}).ToList()
            download = Function(localFile, remotePath) ftp.DownloadFile(localFile, remotePath)
          Case GroupSettings.SourceTypeEnum.Dropbox
            Dim dropbox As New DropboxHelper
            Await dropbox.InitialiseAsync(s, "Myriad Auto Importer", True, DROPBOX_APP_KEY, DROPBOX_APP_SECRET, s.IncludeSubDirectories)
            files = (Await dropbox.ListFilesAsync(s.SourceFolder, s.IncludeSubDirectories)).Where(Function(i) MatchesMask(i.Name, s.FileMask)).
              Select(Function(i) New SourceFile With {.FullName = i.FullName, .Name = i.Name, .ModifiedUtc = i.ModifiedUtc}).ToList()
            download = AddressOf dropbox.DownloadFileAsync
          Case Else
            Dim oneDrive As New AutoImporterOneDriveHelper
            Await oneDrive.InitialiseAsync(group, "Myriad Auto Importer", _Database)
            files = (Await oneDrive.ListFilesAsync(s.SourceFolder, s.IncludeSubDirectories)).Where(Function(i) MatchesMask(i.Name, s.FileMask)).
              Select(Function(i) New SourceFile With {.FullName = i.FullName, .Name = i.Name, .ModifiedUtc = i.ModifiedUtc}).ToList()
            download = AddressOf oneDrive.DownloadFileAsync
        End Select

        ' The files whose key hasn't been imported yet, oldest first, so imports happen in
        ' modification order.
        Dim pending = files.Where(Function(f) Not group.ImportedFiles.Contains(f.Key)).OrderBy(Function(f) f.ModifiedUtc).ToList()
        If s.SourceFileSelectionType = GroupSettings.SourceFileSelectionTypeEnum.NewestFileOnly Then
          ' Only the newest listed file is considered, and only if it is pending; with a new a at
          ' 9:00 and an already imported b at 10:00, nothing is imported.
          pending = files.OrderByDescending(Function(f) f.ModifiedUtc).Take(1).Where(Function(f) pending.Contains(f)).ToList()
        End If

        For Each f In pending
          Dim localFile = f.FullName
          If download IsNot Nothing Then
            ' One temp folder per group, named by its Guid; files with the same name share one
            ' temp path.
            localFile = Path.Combine(Path.GetTempPath(), "MyriadAutoImporter6", group.Guid.ToString("N"), f.Name)
            Directory.CreateDirectory(Path.GetDirectoryName(localFile))
            Await download(localFile, f.FullName)
          End If
          ' Both range ends are 0 unless the group imports within a range.
          Dim rangeStart = If(s.DestinationMediaRangeType = GroupSettings.MediaRangeTypeEnum.WithinRange, s.DestinationRangeStart, 0)
          Dim rangeEnd = If(s.DestinationMediaRangeType = GroupSettings.MediaRangeTypeEnum.WithinRange, s.DestinationRangeEnd, 0)
          Dim result = Await _Database.Media.ImportMediaFileAsync(localFile, Path.GetFileNameWithoutExtension(f.Name), s.DestinationMediaItemType.ToString(), rangeStart, rangeEnd)
          ' The temp copy is deleted whether or not the import succeeded; a Nas source file is
          ' left where it is.
          If download IsNot Nothing Then File.Delete(localFile)
          If IsSuccess(result) Then
            ' Only successes are recorded, so a failed file stays pending and is tried again on
            ' the next pass.
            group.ImportedFiles.Add(f.Key)
            group.LastSuccessfulImportMediaId = result.Result
            group.LastSuccessfulImportDateUtc = Date.UtcNow
            LogEvent(group, $"Imported '{f.Name}' as media item {result.Result}")
          Else
            LogEvent(group, $"Failed to import '{f.Name}': {result.FailOrExceptionMessage()}")
          End If
        Next
      Catch ex As Exception
        ' Any error ends this group's pass; files imported before the error stay recorded.
        LogEvent(group, $"Error checking the source: {ex.Message}")
      Finally
        ftp?.Dispose()
      End Try

      ' Set even when the check failed.
      group.LastCheckedDateUtc = Date.UtcNow
      ' While watching is off a window is writing groups, and a replaced group's copy is stale:
      ' neither may overwrite what was written, nor may a stored version other than the one last
      ' read (edited or deleted elsewhere; the settings check re-reads or drops the group). The
      ' state is stored at a later check.
      If Not _Watching OrElse Not Groups.Contains(group) Then Return
      Dim stored = Await _Database.ImporterGroupStorage.ReadImporterGroupAsync(group.Reference, False, True)
      Dim known As Date
      ' Writes only if the stored copy is still the version last seen; for example, a known 10:00
      ' against a stored 10:05 skips the write and leaves the group to the settings check.
      If stored Is Nothing OrElse Not _StoredVersions.TryGetValue(group.Reference, known) OrElse stored.LastModifiedUtc <> known Then Return
      ' Keeping the stored date unchanged means this state write isn't later taken for a settings
      ' change.
      Dim writeResult = Await _Database.ImporterGroupStorage.WriteImporterGroupAsync(group, New WriteImporterGroupParams With {.PreserveLastModifiedDate = True})
      If Not IsSuccess(writeResult) Then LogEvent(group, writeResult.FailOrExceptionMessage())
    End Function

    Private Shared Function ListFolder(s As GroupSettings) As List(Of SourceFile)
      ' The exception reaches CheckGroupAsync, which logs it for the group.
      If Not Directory.Exists(s.SourceFolder) Then Throw New DirectoryNotFoundException($"The source folder '{s.SourceFolder}' can't be found.")
      Return Directory.EnumerateFiles(s.SourceFolder, "*", If(s.IncludeSubDirectories, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)).
        Where(Function(f) MatchesMask(Path.GetFileName(f), s.FileMask)).
        Select(Function(f) New SourceFile With {.FullName = f, .Name = Path.GetFileName(f), .ModifiedUtc = File.GetLastWriteTimeUtc(f)}).ToList()
    End Function

    Private Shared Function MatchesMask(name As String, masks As String) As Boolean
      ' Masks are separated by ';', blank ones are ignored, and each is a case-insensitive VB Like
      ' pattern; "*.mp3; *.wav" matches "Song.MP3".
      Return masks.Split(";"c).Any(Function(m) m.Trim() > "" AndAlso name.ToLowerInvariant() Like m.Trim().ToLowerInvariant())
    End Function

    ''' <summary>Adds a line to the group's log, the shared log and the events list.</summary>
    Private Sub LogEvent(group As ImporterGroup, message As String)
      ' Without a group the source is "AutoImporter" and only the shared log and events list get
      ' the line.
      Dim source = If(group?.GroupName, "AutoImporter")
      group?.Logging?.Add(AppLogItemStruct.SourceTypeEnum.General, source, message)
      SharedLogging.Add(AppLogItemStruct.SourceTypeEnum.General, source, message)
      ImporterEvents.Default.Add(source, message)
    End Sub

#End Region

    Private _ShowAboutDialogCommand As DelegateCommand
    Public ReadOnly Property ShowAboutDialogCommand As ICommand
      Get
        ' Created on first use and then reused.
        If _ShowAboutDialogCommand Is Nothing Then _ShowAboutDialogCommand = New DelegateCommand(AddressOf ShowAboutDialog)
        Return _ShowAboutDialogCommand
      End Get
    End Property

    Private Sub ShowAboutDialog()
      ' Shows the application title with the assembly version on a second line.
      MessageBox.Show(String.Format("{0}{1}Version {2}", GetApplicationTitle(), Environment.NewLine, GetType(AutoImportEngine).Assembly.GetName().Version), GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

  End Class

End Namespace
