' Backs up changed media files to the enabled backup destinations and removes deleted media from
' them, working from the shared _Changes collection of MediaTransportFile entries keyed by media
' id. SyncFilesAsync first drops destinations whose access cannot be verified. On a full sync it
' then lists each destination's Myriad6\Media folder once, so that per-file checks become lookups
' in that listing instead of remote calls. It then walks the PostProcessed entries in two passes,
' deletes before creates, each in ascending key order. For each entry it picks the destinations
' that need work, exports a transport file when required, starts the uploads or deletes together
' and waits for all of them. An entry leaves _Changes when all or none of its operations succeed,
' and a partial result keeps it.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports GaldeLio.Common6
Imports GaldeLio.Localisation
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadSyncCore6

Namespace MyriadPlayoutBackup6
Partial Public Class PlayoutBackupSyncProvider
    Implements IDisposable
    Implements IMediaSyncGroupCallback
    Implements IFileSystemOperationCallback
    Implements INotifyPropertyChanged

#Region " VB Base Class Overridables "

#Region " Constructor "

#End Region ' Constructor

#End Region ' VB Base Class Overridables

#Region " Methods "

#Region " Sync Methods "

    ''' <summary>
    ''' Runs one sync round over _Changes. It returns early, without resetting TotalProgress, when
    ''' no destination is usable or ResolveFiles yields nothing, and otherwise ends with
    ''' CurrentActionProgress at 0. The enabledFileSystems list built here is shared by every item
    ''' and both passes and only ever shrinks, so a destination dropped after failing authentication
    ''' stays out for the rest of the round.
    ''' </summary>
    Protected Async Function SyncFilesAsync() As Task
        '' Create list of enabled backup destinations
        If _Changes.Where(Function(kvp) kvp.Value.IsPreProcessed).OrderBy(Function(kvp) kvp.Key).ToList().Count > 0 Then
            Await Me.EnsureRequiredFoldersAsync()
            ' Destinations that are signing in or not authenticated are excluded here; the
            ' IsSigningIn test is not repeated later, while IsAuthenticated is re-applied before
            ' every item.
            Dim enabledFileSystems As List(Of FileSystem) = Me.Settings.EnabledFileSystems.Where(Function(fs) fs.Settings.IsAuthenticated AndAlso Not fs.IsSigningIn).ToList

            If enabledFileSystems.Count = 0 Then
                ' The missing-destinations message is logged only on a full sync, so a pre-check
                ' round with no destination returns silently.
                If Me._isFullSync Then
                    Me.AddToLog(My.Resources.BackupResources.NoConnectedBackupDestinationsText, True)
                End If
                Return
            Else
                Me.StatusText = My.Resources.BackupResources.SyncingMediaEllipsisText

                '' Authenticate with source or destination file system

                For fileSystemCounter As Integer = enabledFileSystems.Count - 1 To 0 Step -1
                    ' The loop runs from the last index down so that RemoveAt on a failed
                    ' destination does not shift the destinations not yet visited.
                    Dim fileSystem As FileSystem = enabledFileSystems(fileSystemCounter)
                    If Not fileSystem.HasValidAuthentication Then
                        Try
                            ' HasValidAuthentication is set only when VerifyAccessAsync returns
                            ' without throwing; a destination already flagged as valid is not
                            ' checked again here.
                            Await fileSystem.VerifyAccessAsync()
                            fileSystem.HasValidAuthentication = True
                        Catch ex As Exception
                            ' The failure is recorded on the destination itself with the current
                            ' time, as well as in the log.
                            fileSystem.LastOperationDescription = String.Format(My.Resources.BackupResources.TimeErrorMessageText,
                                                                                Now, ex.Message)
                            DebugCode.AppendException(ex) : DebugCode.ExitMethod()
                            Me.AddToLog(String.Format(My.Resources.BackupResources.ErrorVerifyingAccessToValueText, fileSystem.Name, fileSystem.Settings.InfoText, ex.Message), True)

                            ' A destination that fails this check is left out of the whole round,
                            ' not just one file.
                            enabledFileSystems.RemoveAt(fileSystemCounter)
                        End Try
                    End If
                Next

                '' Process file changes and deletions
                If ResolveFiles(_Changes).Any() Then
                    ' Filled anew by each pass of the action loop below.
                    Dim changedFilesList As List(Of KeyValuePair(Of Integer, MediaTransportFile)) = Nothing

                    '' Read destination folder contents
                    Dim changesDic As Dictionary(Of FileSystem, List(Of FileSystemItem)) = Nothing

                    ' The folder listing is taken only on a full sync; a pre-check sync queries
                    ' each destination per file instead, so changesDic stays Nothing and is read
                    ' only in the full-sync branch.
                    If Me._isFullSync Then

                        changesDic = New Dictionary(Of FileSystem, List(Of FileSystemItem))
                        For Each fileSystem As FileSystem In enabledFileSystems

                            Me.StatusText = String.Format(My.Resources.BackupResources.ReadingRemoteItemsOnValueEllipsisText,
                                                          EnumDescription(fileSystem.FileSystemType), fileSystem.Settings.InfoText)

                            '' Get list of files from the required folder
                            Dim readFolderOperation As New FileSystemOperation With {
                                .Source = New FileSystemItem("") With {.Path = "Myriad6\Media"},
                                .CancelTokenSource = New CancellationTokenSource(),
                                .OperationType = FileSystemOperation.OperationTypeEnum.GetItems
                            }

                            ' A failed or empty listing still leaves an empty list for the
                            ' destination, so every file then counts as missing there and is
                            ' uploaded.
                            Dim readFolderResult As FileSystemOperation = Await fileSystem.RunOperationAsync(readFolderOperation)

                            ' Added before the result is checked so every destination in
                            ' enabledFileSystems has a key; the later changesDic(fileSystem)
                            ' lookups rely on this, and enabledFileSystems only shrinks
                            ' afterwards.
                            changesDic.Add(fileSystem, New List(Of FileSystemItem))

                            If (readFolderResult.Result = FileSystemOperation.ResultEnum.Success AndAlso
                                readFolderResult.ResultItems IsNot Nothing AndAlso
                                readFolderResult.ResultItems.Any) Then

                                Dim fileItems As New List(Of FileSystemItem)
                                For Each item As FileSystemItem In readFolderResult.ResultItems
                                    ' Folders are dropped and names are lower-cased so they match
                                    ' the lower-cased filename of each change, e.g. a remote
                                    ' Clip.WAV is found for a change named clip.wav.
                                    If item.IsFile Then
                                        item.Name = item.Name.ToLower()
                                        fileItems.Add(item)
                                    End If
                                Next

                                changesDic(fileSystem).AddRange(fileItems)
                            End If

                            ' The logged count covers files only, since folders were dropped
                            ' above.
                            Me.AddToLog(String.Format(My.Resources.BackupResources.FoundMediaItemsOnValueEllipsisText,
                                                      changesDic(fileSystem).Count, EnumDescription(fileSystem.FileSystemType), fileSystem.Settings.InfoText), True)
                        Next
                    End If

                    '' Copy changed files
                    For actionType As Integer = 1 To 4

                        ' Passes 1 and 4 use empty lists and so do nothing; pass 2 handles deletes
                        ' and pass 3 creates, so all deletions of the round are issued before any
                        ' upload.
                        Select Case actionType

                            Case 1
                                changedFilesList = New List(Of KeyValuePair(Of Integer, MediaTransportFile))

                            ' Each list is a snapshot made with ToList, so removing entries from
                            ' _Changes while iterating does not disturb the loop.
                            Case 2
                                '' Get deleted items

                                changedFilesList = (From _changesKvp As KeyValuePair(Of Integer, MediaTransportFile) In Me._Changes
                                                    Where _changesKvp.Value.State = SyncDbRowStateEnum.PostProcessed AndAlso
                                                        _changesKvp.Value.Action = PlayoutBackupActionEnum.Delete
                                                    Order By _changesKvp.Key).ToList()

                            Case 3
                                '' Prepare files that needs to be backed up or deleted

                                changedFilesList = (From _changesKvp As KeyValuePair(Of Integer, MediaTransportFile) In Me._Changes
                                                    Where _changesKvp.Value.State = SyncDbRowStateEnum.PostProcessed AndAlso
                                                        _changesKvp.Value.Action = PlayoutBackupActionEnum.Create
                                                    Order By _changesKvp.Key).ToList()
                            Case 4
                                changedFilesList = New List(Of KeyValuePair(Of Integer, MediaTransportFile))

                        End Select

                        ' The inner loop never runs for an empty list, so the divisions by
                        ' changedFilesListCount below never divide by zero.
                        Dim changedFilesListCount As Integer = changedFilesList.Count

                        For changedFilesListCounter As Integer = 0 To changedFilesListCount - 1
                            Dim filename As String

                            ' Exit For leaves only this item loop; the next pass hits the same
                            ' check on its first item, so cancellation also stops the remaining
                            ' passes, each one resetting the progress to 0.
                            If Me._mainCancelTokenSource.IsCancellationRequested Then
                                Me.TotalProgress.CurrentActionProgress = 0
                                Exit For
                            End If

                            '' Refresh the list of enabled fileSystems based on potential failed
                            '' authentication
                            enabledFileSystems = enabledFileSystems.Where(Function(fs) fs.Settings.IsAuthenticated).ToList()

                            '' Get file details
                            Dim changedFileKvp As KeyValuePair(Of Integer, MediaTransportFile) = changedFilesList(changedFilesListCounter)
                            Dim changedFile As MediaTransportFile = changedFileKvp.Value

                            '' Show progress
                            If actionType = 2 Then
                                Me.StatusText = String.Format(My.Resources.BackupResources.CheckingDeletedMediaValueEllipsisText,
                                                              ToInvariantString(changedFile.MediaId))
                            ElseIf actionType = 3 Then
                                Me.StatusText = String.Format(My.Resources.BackupResources.CheckingMediaValueEllipsisText,
                                                              ToInvariantString(changedFile.MediaId))
                            End If

                            ' Progress is the share of items reached so far; the 3rd of 4 items
                            ' gives (2 + 1) / 4 * 100 = 75.
                            Me.TotalProgress.CurrentActionProgress = (changedFilesListCounter + 1) / changedFilesListCount * 100


                            ' The snapshot held only PostProcessed entries, so these cases apply
                            ' to entries whose State changed after the list was built; each is
                            ' skipped without touching any destination.
                            Select Case changedFile.State
                                Case SyncDbRowStateEnum.Processing
                                    '' Skip files that are already being processed
                                    Me.TotalProgress.CurrentActionProgress = ToRange((CDbl(changedFilesListCounter + 1) / changedFilesListCount) * 100, 0, 100)

                                    Continue For
                                ' A New entry has its action reset to Unknown before being
                                ' skipped, but stays in _Changes.
                                Case SyncDbRowStateEnum.New
                                    changedFile.Action = PlayoutBackupActionEnum.Unknown
                                    ' ToRange keeps the percentage within 0 to 100.
                                    Me.TotalProgress.CurrentActionProgress = ToRange((CDbl(changedFilesListCounter + 1) / changedFilesListCount) * 100, 0, 100)

                                    Continue For
                                Case SyncDbRowStateEnum.Completed
                                    '' Item was checked dring precheck, no need to double check
                                    Continue For
                                Case SyncDbRowStateEnum.Canceled
                                    '' Item was flagged as duplicate
                                    Continue For
                            End Select


                            '' Media item needs to be backed to all enabled destination servers
                            '' that does not already have a valid copy

                            filename = changedFile.Filename.ToLower()
                            ' filename is lower-cased only to match names in changesDic; the
                            ' unchanged Filename is still used for remote paths and log text.
                            Select Case changedFile.Action
                                Case PlayoutBackupActionEnum.Create

                                    ' Per-file state: the upload tasks, whether the transport file
                                    ' is ready, and the destinations that need this file.
                                    Dim changedFileBackupOperations As New List(Of Task(Of FileSystemOperation))

                                    Dim changedFileExportSuccess As Boolean = False
                                    Dim changedFileDestinations As New List(Of FileSystem)

                                    If Me._isFullSync Then
                                        '' Full sync: Only process destinations that does not have a valid file copy or are out of date
                                        For Each fileSystem As FileSystem In enabledFileSystems
                                            '' Ignore filesystems that are already up-to-date
                                            Dim existingValidDestinationItem As FileSystemItem = changesDic(fileSystem).
                                                    Where(Function(item) item.Name = filename).FirstOrDefault()

                                            ' A copy counts as current when its write time equals
                                            ' the local modified time after both pass through
                                            ' RoundUpToSecond; LocalModifiedUtc must have a value
                                            ' here because .Value is read.
                                            If existingValidDestinationItem IsNot Nothing AndAlso
                                                RoundUpToSecond(existingValidDestinationItem.LastWriteTimeUtc) =
                                                    RoundUpToSecond(changedFile.LocalModifiedUtc.Value) Then
                                                '' Media item is up-to-date
                                                Continue For
                                            End If

                                            '' Destination file is missing or out of date
                                            changedFileDestinations.Add(fileSystem)

                                        Next

                                    Else
                                        '' Pre-check sync: Check each destination for an up-to-date copy of the file
                                        For Each fileSystem As FileSystem In enabledFileSystems
                                            ' A pre-check sync asks each destination for this one
                                            ' file by name in Myriad6\Media rather than listing
                                            ' the folder.
                                            Dim checkFileOperation As New FileSystemOperation With {
                                                .Source = New FileSystemItem(changedFile.Filename) With {.Path = "Myriad6\Media"},
                                                .CancelTokenSource = New CancellationTokenSource(),
                                                .OperationType = FileSystemOperation.OperationTypeEnum.GetItems
                                            }

                                            Await fileSystem.RunOperationAsync(checkFileOperation)

                                            ' Only the first returned item is considered, and it
                                            ' must be a file to count as an existing copy.
                                            Dim existingDestinationItem As FileSystemItem = checkFileOperation.ResultItems.FirstOrDefault()

                                            If existingDestinationItem IsNot Nothing AndAlso existingDestinationItem.IsFile AndAlso
                                                RoundUpToSecond(existingDestinationItem.LastWriteTimeUtc) =
                                                    RoundUpToSecond(changedFile.LocalModifiedUtc.Value) Then
                                                '' Media item is up-to-date
                                                Me.AddToLog(String.Format(My.Resources.BackupResources.MediaIdUpToDateInCacheText,
                                                                          changedFile.MediaId, fileSystem.Name, fileSystem.Settings.InfoText), False)
                                                ' Destinations with a matching copy are logged and
                                                ' left out of changedFileDestinations.
                                                Continue For
                                            End If

                                            '' Destination file is missing or out of date
                                            changedFileDestinations.Add(fileSystem)
                                        Next

                                    End If

                                    '' Check if there is any valid backup destinations 
                                    If changedFileDestinations.Any() Then


#Disable Warning BC42358 ' Because this call is not awaited,
#Disable Warning BC42016
                                        '' Export a new transport file
                                        DebugCode.Append(5, $"Item needs backing up {changedFile.MediaId} - Export TransportFile:{changedFile.ExportTransportFile}")

                                        ' With ExportTransportFile set, CreateTransportFileAsync
                                        ' must succeed before any upload starts; on failure the
                                        ' error is logged and changedFileExportSuccess stays
                                        ' False, so no upload runs and the no-operations branch
                                        ' further down decides whether the entry is removed.
                                        If changedFile.ExportTransportFile Then
                                            changedFileExportSuccess = Await Me.CreateTransportFileAsync(changedFile)
                                            If Not changedFileExportSuccess Then
                                                '' The transport file has been deleted from the media, stop backup of the file requires
                                                '' human intevention to fix the media item
                                                Me.AddToLog(String.Format(My.Resources.BackupResources.ErrorExportingTransportFileMediaIdText,
                                                                          ToInvariantString(changedFile.MediaId)), True)

                                            End If
                                            ' The status text switches to backing up whether or
                                            ' not the export succeeded.
                                            Me.StatusText = String.Format(My.Resources.BackupResources.BackingUpMediaValueEllipsisText,
                                                                          ToInvariantString(changedFile.MediaId))

                                        Else
                                            '' No need to export for a transportfile already on disk or for a deleted file 
                                            changedFileExportSuccess = True

                                        End If
                                    Else
                                        '' No reason to export if there is no valid destinations
                                        _Changes.TryRemove(changedFile.MediaId, changedFile)
                                    End If
#Enable Warning BC42016
#Enable Warning BC42358 ' Because this call is not awaited,

                                    '' Update progress
                                    Me.TotalProgress.CurrentActionProgress = (changedFilesListCounter + 1) / changedFilesListCount * 100

                                    ' False here means either the export failed or no destination
                                    ' needed the file; in the latter case the entry was already
                                    ' removed from _Changes above.
                                    If changedFileExportSuccess Then
                                        '' Do the actual backup operations
                                        For changedFileDestinationCounter As Integer = changedFileDestinations.Count - 1 To 0 Step -1

                                            ' Destinations are walked from the end so RemoveAt
                                            ' keeps the remaining indexes valid.
                                            Dim changedFileDestination As FileSystem = changedFileDestinations(changedFileDestinationCounter)

                                            ' Only destinations not flagged as authenticated are
                                            ' re-verified; a failure removes the destination from
                                            ' this file's targets and from enabledFileSystems, so
                                            ' later files of this round skip it too.
                                            If Not changedFileDestination.HasValidAuthentication Then
                                                Try
                                                    Await changedFileDestination.VerifyAccessAsync()
                                                Catch ex As Exception
                                                    changedFileDestination.LastOperationDescription = String.Format(My.Resources.BackupResources.TimeAuthenticationErrorText,
                                                                                                                    Now)

                                                    ' After the first detailed error is logged
                                                    ' LogAuthError becomes False, so repeated failures
                                                    ' for the same destination log only the short
                                                    ' per-file message below.
                                                    If changedFileDestination.LogAuthError Then
                                                        DebugCode.AppendException(ex) : DebugCode.ExitMethod()
                                                        Me.AddToLog(String.Format(My.Resources.BackupResources.ErrorVerifyingAccessToValueText,
                                                                                  changedFileDestination.Name, changedFileDestination.Settings.InfoText, ex.Message), True)

                                                        '' Only add the log text once
                                                        changedFileDestination.LogAuthError = False
                                                    End If

                                                    '' Remove the filesystem from the backup targets
                                                    changedFileDestinations.RemoveAt(changedFileDestinationCounter)
                                                    enabledFileSystems.Remove(changedFileDestination)

                                                    Me.AddToLog(String.Format(My.Resources.BackupResources.CouldNotBackupNotAuthenticatedErrorText, changedFile.Filename,
                                                                              changedFileDestination.Name, changedFileDestination.Settings.InfoText), True)
                                                End Try

                                            End If

                                        Next

                                        '' Start actual backup of file after Create Transport File task is completed or skipped
                                        For Each changedFileDestination As FileSystem In changedFileDestinations

                                            Try
                                                ' Each destination gets its own read stream on the
                                                ' temp file, and FileShare.Read lets the concurrent
                                                ' uploads open the same file together; if opening or
                                                ' building the operation throws, the error is
                                                ' reported and only that destination is skipped.
                                                Dim transportFileStream As FileStream = System.IO.File.Open(changedFile.TempFile, FileMode.Open, FileAccess.Read, FileShare.Read)

                                                ' The upload carries the local modified time as
                                                ' LastWriteTimeUtc, Callback = Me hands the
                                                ' operation to this provider's
                                                ' IFileSystemOperationCallback members, and Tag
                                                ' holds the entry being backed up.
                                                Dim backupFileOperation As New FileSystemOperation With {
                                                .Source = New FileSystemItem(changedFile.Filename) With
                                                    {
                                                        .Name = changedFile.Filename,
                                                        .EntityStream = transportFileStream,
                                                        .LastWriteTimeUtc = changedFile.LocalModifiedUtc.Value
                                                    },
                                                .Destination = New FileSystemItem() With {
                                                    .Name = changedFile.Filename,
                                                    .Path = "Myriad6\Media"
                                                },
                                                .OperationType = FileSystemOperation.OperationTypeEnum.Upload,
                                                .Progress = New Common6.ProgressClass(),
                                                .SetAsCurrentOperation = True,
                                                .Callback = Me,
                                                .CancelTokenSource = New CancellationTokenSource(),
                                                .Tag = changedFile
                                            }
                                                ' Processing is set before the task starts; the
                                                ' removal checks after WhenAll act only while the
                                                ' entry still has this State.
                                                changedFile.State = SyncDbRowStateEnum.Processing

                                                ' The task is stored without awaiting so the uploads
                                                ' to all destinations run at the same time.
                                                changedFileBackupOperations.Add(changedFileDestination.RunOperationAsync(backupFileOperation))
                                            Catch ex As Exception
                                                DebugCode.ReportError(String.Format(My.Resources.BackupResources.CreatingATaskToBackupTheFileErrorText,
                                                                                   changedFile.TempFile), ex, True, False)
                                            End Try

                                        Next

                                    End If

                                    '' Wait for all backup operations for file to complete
                                    If changedFileBackupOperations.Any() Then
                                        ' WhenAll waits for every upload, so the Result read from
                                        ' each task below comes from a completed task.
                                        Await Task.WhenAll(changedFileBackupOperations)

                                        Dim successfulUploads As Integer = changedFileBackupOperations.Where(Function(t)
                                                                                                                 Return t.Result.Result = FileSystemOperation.ResultEnum.Success
                                                                                                             End Function).Count()

                                        ' The entry leaves _Changes when all or none of the
                                        ' targets succeeded; a partial result, e.g. 2 of 3
                                        ' uploads, keeps the entry and its TempFile. A destination
                                        ' whose stream could not be opened still counts in
                                        ' changedFileDestinations.Count, so it turns a full
                                        ' success into a partial one.
                                        If successfulUploads = changedFileDestinations.Count OrElse successfulUploads = 0 Then
                                            '' Mission accomplished or Media item is unlikely to work anyway

                                            '' Set backup action result
                                            If successfulUploads = changedFileDestinations.Count Then
                                                '' update state for successful operations
                                                changedFile.TempFile = Nothing
                                            End If

                                            ' When none succeeded, TempFile is kept but the entry
                                            ' is still removed, provided State is still
                                            ' Processing.
                                            If changedFile.State = SyncDbRowStateEnum.Processing Then
                                                '' Remove completed items or aborted items can not be fixed by backup engine
                                                _Changes.TryRemove(changedFile.MediaId, changedFile)
                                            End If
                                        End If
                                    Else
                                        ' Reached when no upload task was created, such as when no
                                        ' destination needed the file or the export failed; the
                                        ' entry is removed only if its State is Processing.
                                        If changedFile.State = SyncDbRowStateEnum.Processing Then
                                            '' Remove completed items or aborted items can not be fixed by backup engine
                                            _Changes.TryRemove(changedFile.MediaId, changedFile)
                                        End If
                                    End If

                                Case PlayoutBackupActionEnum.Delete
                                    '' Item needs to be deleted from all enabled destination servers

                                    '' Verify that the item is still deleted from the media
                                    '' Get latest deletion status for the action
                                    Dim deleteActionCanceled As Boolean = False
                                    Dim itemStatusResult As MyriadMedia.ReadItemStatusResult = Nothing

                                    ' The deletion is re-checked in the database only within
                                    ' DeleteDelaySeconds plus 30 seconds of LocalDeletedUtc; with
                                    ' DeleteDelaySeconds = 60, an item deleted 80 seconds ago is
                                    ' checked and one deleted 100 seconds ago is deleted without a
                                    ' check.
                                    If changedFile.LocalDeletedUtc + TimeSpan.FromSeconds(Me.Settings.DeleteDelaySeconds + 30) >= Date.UtcNow Then

                                        itemStatusResult = Await BackupAppContext.Current.BackupEngine.MyriadDatabase.Media.ReadItemStatusAsync(changedFile.MediaId, True)
                                        ' A missing status result counts as still deleted, so only
                                        ' a status read without the Deleted flag cancels the
                                        ' delete.
                                        If itemStatusResult Is Nothing OrElse
                                            (itemStatusResult.ItemStatus And Common6.MyriadMediaStatusEnum.Deleted) = Common6.MyriadMediaStatusEnum.Deleted Then

                                            '' Delete command is still relevant
                                            deleteActionCanceled = False
                                        Else
                                            '' The media item has been undeleted - cancel delete action
                                            deleteActionCanceled = True
                                        End If


                                    End If

                                    If Not deleteActionCanceled Then

                                        Dim changedFileDeleteOperations As New List(Of Task(Of FileSystemOperation))

                                        ' Check if there is any destination servers not yet having the delete change
                                        For enabledFileSystemCounter As Integer = enabledFileSystems.Count - 1 To 0 Step -1

                                            ' Walked from the end so that RemoveAt on a failed
                                            ' destination leaves the indexes still to visit
                                            ' unchanged; a removed destination is also skipped by
                                            ' later files of this round.
                                            Dim changedFileDestination As FileSystem = enabledFileSystems(enabledFileSystemCounter)

                                            If Not changedFileDestination.HasValidAuthentication Then
                                                Try
                                                    Await changedFileDestination.VerifyAccessAsync()
                                                Catch ex As Exception
                                                    changedFileDestination.LastOperationDescription = String.Format(My.Resources.BackupResources.TimeAuthenticationErrorText,
                                                                                                                    Now)

                                                    If changedFileDestination.LogAuthError Then
                                                        DebugCode.AppendException(ex) : DebugCode.ExitMethod()
                                                        Me.AddToLog(String.Format(My.Resources.BackupResources.ErrorVerifyingAccessToValueText,
                                                                                  changedFileDestination.Name, changedFileDestination.Settings.InfoText, ex.Message), True)

                                                        '' Only add the log text once
                                                        changedFileDestination.LogAuthError = False
                                                    End If

                                                    '' Remove the filesystem from the backup targets
                                                    enabledFileSystems.RemoveAt(enabledFileSystemCounter)

                                                    Me.AddToLog(String.Format(My.Resources.BackupResources.CouldNotBackupNotAuthenticatedErrorText, changedFile.Filename,
                                                                              changedFileDestination.Name, changedFileDestination.Settings.InfoText), True)

                                                End Try
                                            End If

                                        Next

                                        ' Deletes go to every remaining enabled destination, not
                                        ' only those known to hold a copy, with RecycleOnDelete
                                        ' set; like the uploads they run concurrently.
                                        For Each changedFileDestination As FileSystem In enabledFileSystems
                                            '' Delete file
                                            Dim deleteFileOperation As New FileSystemOperation With {
                                                .Source = New FileSystemItem(changedFile.Filename) With
                                                {.Path = "Myriad6\Media"},
                                                .OperationType = FileSystemOperation.OperationTypeEnum.Delete,
                                                .RecycleOnDelete = True,
                                                .Callback = Me,
                                                .Tag = changedFile
                                            }
                                            ' PostProcessing marks the entry as in flight; the
                                            ' removal below happens only while it still holds this
                                            ' State.
                                            changedFile.State = SyncDbRowStateEnum.PostProcessing

                                            changedFileDeleteOperations.Add(changedFileDestination.RunOperationAsync(deleteFileOperation))

                                        Next

                                        ' No delete task exists only when enabledFileSystems is
                                        ' empty.
                                        If changedFileDeleteOperations.Any() Then
                                            '' Wait for all delete operations for file to complete
                                            Await Task.WhenAll(changedFileDeleteOperations)

                                            '' Set backup action result
                                            Dim successfulDeletes As Integer = changedFileDeleteOperations.Where(Function(t)
                                                                                                                     Return t.Result.Result = FileSystemOperation.ResultEnum.Success
                                                                                                                 End Function).Count()

                                            ' enabledFileSystems is not changed between starting
                                            ' the tasks and this count, so the comparison is
                                            ' against the number of deletes started; all or none
                                            ' succeeding clears TempFile and removes the entry, a
                                            ' partial result keeps it.
                                            If successfulDeletes = enabledFileSystems.Count OrElse successfulDeletes = 0 Then
                                                '' Mission accomplished or Media item is unlikely to work anyway

                                                '' Update state for File deleted from media
                                                changedFile.TempFile = Nothing

                                                If changedFile.State = SyncDbRowStateEnum.PostProcessing Then
                                                    '' Remove completed items or aborted items can not be fixed by backup engine
                                                    _Changes.TryRemove(changedFile.MediaId, changedFile)
                                                End If
                                            End If

                                        Else
                                            If changedFile.State = SyncDbRowStateEnum.PostProcessing Then
                                                '' Remove completed items or aborted items can not be fixed by backup engine
                                                _Changes.TryRemove(changedFile.MediaId, changedFile)
                                            End If
                                        End If


                                    Else
                                        '' Media item is reundeleted, update state
                                        changedFile.LocalExists = True

                                        '' Recreate TransportFile because GUID has changd since deletion

                                        changedFile.LocalModifiedUtc = itemStatusResult.LastModifiedUtc
                                        ' itemStatusResult is never Nothing on this branch,
                                        ' because the delete is canceled only after a status was
                                        ' read; the restored item is marked as existing, takes the
                                        ' database modification time and is flagged for a new
                                        ' transport file export.
                                        changedFile.ExportTransportFile = True

                                        ' None is not PostProcessed, so the create pass of this
                                        ' run does not pick the item up. It is backed up in a
                                        ' later run.
                                        changedFile.State = SyncDbRowStateEnum.None

                                        ' The re-upload is held back until WriteDelaySeconds after
                                        ' the database modification time, e.g. 20 seconds after
                                        ' LastModifiedUtc for a setting of 20; a zero or negative
                                        ' setting stores Date.MinValue instead.
                                        If Me.Settings.WriteDelaySeconds > 0 Then
                                            changedFile.DelayUntilUtc = itemStatusResult.LastModifiedUtc + TimeSpan.FromSeconds(Me.Settings.WriteDelaySeconds)
                                        Else
                                            changedFile.DelayUntilUtc = Date.MinValue
                                        End If

                                        Me.AddToLog(String.Format(My.Resources.BackupResources.PreviouslyDeletedItemHasNewContentText,
                                                                  ToInvariantString(changedFile.MediaId)), True)

                                    End If


                                ' Entries whose Action is neither Create nor Delete, such as
                                ' Unknown, are left in _Changes untouched.
                                Case Else
                                    Continue For

                            End Select

                        Next
                    Next

                    '' OK
                    Me.StatusText = My.Resources.GeneralResources.MonitoringText
                Else
                    Return
                End If
            End If

            ' Reached after both passes or after cancellation; the early Return paths above skip
            ' this reset.
            Me.TotalProgress.CurrentActionProgress = 0
        End If

    End Function

#End Region ' Sync Methods

#End Region ' Methods

End Class
End Namespace
