' Backs up playout media items to remote file systems. ResolveFiles turns pending change rows into
' Create or Delete transfer work. The IFileSystemOperationCallback methods receive each
' operation's start, status and completion, log them and feed failures back into the rows. A
' failed Upload or Delete raises the row's UploadAttemptCount and either drops it from _Changes at
' 20 attempts or returns it to state None with a 30 second DelayUntilUtc, which ResolveFiles
' honours on its next pass. Status, CheckingInProgress, Settings and StatusText raise
' PropertyChanged only on a real change, and Status and CheckingInProgress also refresh CanExecute
' so CheckNowCommand follows them.
Imports System.Text
Imports System.Collections.Concurrent
Imports System.Windows
Imports GaldeLio.Common6
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.My.Resources
Imports GaldeLio.MyriadSyncCore6
Imports GaldeLio.MyriadMediaEngineCore6
Imports System.ComponentModel
Imports System.Threading
Imports Prism.Commands
Imports GaldeLio.Localisation

Namespace MyriadPlayoutBackup6
Partial Public Class PlayoutBackupSyncProvider
    Implements INotifyPropertyChanged, IDisposable, IMediaSyncGroupCallback, IFileSystemOperationCallback
    Private Const CHANGE_COUNT_BEFORE_USING_LIST_FOLDER As Integer = 10

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


    ''' <summary>
    ''' Raises PropertyChanged with the given name; the setters pass NameOf so the name stays in
    ''' step with the property if it is renamed.
    ''' </summary>
    Protected Friend Sub NotifyPropertyChanged(propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

    Public Event LogText As LogTextEventHandler

    Private _Context As BackupAppContext
    Public Property Context() As BackupAppContext
        Get
            Return _Context
        End Get
        Set(ByVal value As BackupAppContext)
            _Context = value
        End Set
    End Property

    Private _TotalProgress As ProgressClass = New ProgressClass
    Public Property TotalProgress() As ProgressClass
        Get
            Return _TotalProgress
        End Get
        Set(ByVal value As ProgressClass)
            _TotalProgress = value
        End Set
    End Property

    Private _UploadCount As UInteger
    Public Property UploadCount() As UInteger
        Get
            Return _UploadCount
        End Get
        Set(ByVal value As UInteger)
            _UploadCount = value
        End Set
    End Property

    Private _DownloadCount As UInteger
    Public Property DownloadCount() As UInteger
        Get
            Return _DownloadCount
        End Get
        Set(ByVal value As UInteger)
            _DownloadCount = value
        End Set
    End Property

    Private _LocalDeletionCount As UInteger
    Public Property LocalDeletionCount() As UInteger
        Get
            Return _LocalDeletionCount
        End Get
        Set(ByVal value As UInteger)
            _LocalDeletionCount = value
        End Set
    End Property

    Private _CloudDeletionCount As UInteger
    Public Property CloudDeletionCount() As UInteger
        Get
            Return _CloudDeletionCount
        End Get
        Set(ByVal value As UInteger)
            _CloudDeletionCount = value
        End Set
    End Property

    ''' <summary>
    ''' Enablement comes from CanExecuteCheckNow, and it is re-queried when the Status and
    ''' CheckingInProgress setters raise CanExecuteChanged on a change.
    ''' </summary>
    Private _CheckNowCommand As New DelegateCommand(AddressOf ExecuteCheckNow, AddressOf CanExecuteCheckNow)
    Public ReadOnly Property CheckNowCommand As DelegateCommand
        Get
            Return _CheckNowCommand
        End Get
    End Property

    ''' <summary>
    ''' Built once per instance and reused, with PreserveLastModifiedDate switched on in addition to
    ''' the flags passed to the constructor.
    ''' </summary>
    Private ReadOnly _importTransportFileParams As New MyriadMedia.ImportTransportFileParams(CType(66, MyriadMedia.ImportTransportFileParams.ImportFlags)) With {.PreserveLastModifiedDate = True}

    ''' <summary>
    ''' Determine whether any of the selected groups includes the specified media item ID.
    ''' </summary>
    Public Function IsMediaIdForBackup(mediaId As Integer, groups As List(Of MediaSyncGroupBase)) As Boolean
        ' Takes the first group whose ContainsMediaId reports the item; an empty group list gives
        ' Nothing, so the result is False.
        Dim thisGroup As MediaSyncGroupBase = groups.Where(Function(g) g.ContainsMediaId(mediaId)).FirstOrDefault
        Dim inThisGroup As Boolean = thisGroup IsNot Nothing
        Dim contentExists As Boolean

        Dim engine As BackupEngine = BackupAppContext.Current.BackupEngine
        ' Without a backup engine there is no database to read, so the answer is False whatever
        ' the groups say.
        If engine Is Nothing Then Return False
        With engine.MyriadDatabase.Media.ReadItem(mediaId, True)
            ' Only Audio and Video items have their content checked; any other content type leaves
            ' contentExists False, so such items are never for backup even when a group holds
            ' them. Example: item in a group, Audio, ContentExists Yes gives True; the same item
            ' with content not found gives False.
            Select Case .ContentType
                Case MediaContentTypesEnum.Audio, MediaContentTypesEnum.Video
                    .CheckContentExists()
                    If .ContentExists = ContentExistsEnum.Yes Then
                        contentExists = True
                    End If
            End Select
        End With
        Return inThisGroup AndAlso contentExists

    End Function

    Private Function CanExecuteCheckNow() As Boolean
        ' Both conditions must hold: the provider must be Started and no check may already be
        ' running.
        Return Not _CheckingInProgress AndAlso Status = SyncProviderStatusEnum.Started
    End Function

    Public Sub ExecuteCheckNow()
        ' The prompt appears only when CanUserSync is True; answering No, or CanUserSync being
        ' False, leaves both the flag and the event untouched.
        If CanUserSync AndAlso MessageBox.Show(String.Format(BackupResources.OperationMayTakeTimeToCompleteBackingUpManyMediaItemsText, vbLf, GeneralResources.DoYouWantToContinuePromptText), BackupAppContext.Current.ApplicationInfo.Title, MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
            ' The flag is set before the event is signalled, so anything woken by _syncEvent
            ' already sees that a full sync was asked for.
            _isFullSync = True
            _syncEvent.Set()
        End If
    End Sub
    Public Sub CleanupTempFiles(age As TimeSpan)
        ' Candidates are only files matching PlayoutBackup_*.* in the temp folder and all its
        ' subfolders.
        Dim tempFiles As ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(Me.Settings.TempFolder, FileIO.SearchOption.SearchAllSubDirectories, "PlayoutBackup_*.*")
        For Each file As String In tempFiles
            Dim deleteIt As Boolean = True
            ' A zero or negative age deletes every matching file; otherwise a file goes only once
            ' its last write plus age is earlier than now. Example: with an age of 1 day, a file
            ' last written 30 hours ago is deleted and one written 20 hours ago is kept.
            If age > TimeSpan.Zero Then
                deleteIt = New IO.FileInfo(file).LastWriteTimeUtc() + age < DateTime.UtcNow
            End If
            If deleteIt Then
                ' Any exception is swallowed, so one file that cannot be deleted does not stop the
                ' rest of the loop.
                Try
                    IO.File.Delete(file)
                Catch ex As Exception
                    'Don't care
                End Try
            End If
        Next
    End Sub
    ''' <summary>
    ''' Only rows with a non-zero MediaId and state None are considered. Every other row is left
    ''' exactly as it was. Rows that get an action are set to PostProcessed for SyncFilesAsync.
    ''' </summary>
    Protected Function ResolveFiles(rows As ConcurrentDictionary(Of Integer, MediaTransportFile)) As List(Of MediaTransportFile)
        Dim transferFiles As New List(Of MediaTransportFile)
        Dim removeItems As New Dictionary(Of Integer, MediaTransportFile)
        For Each row As KeyValuePair(Of Integer, MediaTransportFile) In rows
            With row.Value
                ' Marks rows held back by a future DelayUntilUtc; such rows keep state None and
                ' stay in rows, so a later pass can pick them up.
                Dim delayed As Boolean = False
                If .MediaId <> 0 AndAlso .State = SyncDbRowStateEnum.None Then
                    Dim resolvedAction As PlayoutBackupActionEnum = PlayoutBackupActionEnum.Unknown
                    ' Example: LocalExists False, LocalModifiedUtc 10:00 and LocalDeletedUtc 11:00
                    ' gives Delete, while a modified time of 12:00 gives Create. A file that
                    ' exists locally always resolves to Create.
                    If Not (.LocalExists) Then
                        ' Both sides are nullable dates, so if either is missing the comparison
                        ' yields Nothing, which If treats as False and the row resolves to Delete.
                        If (.LocalModifiedUtc > .LocalDeletedUtc) Then
                            resolvedAction = PlayoutBackupActionEnum.Create
                        Else
                            resolvedAction = PlayoutBackupActionEnum.Delete
                        End If
                    Else
                        resolvedAction = PlayoutBackupActionEnum.Create
                    End If
                    ' FileSystemOperationCompleted sets this to now plus 30 seconds after a failed
                    ' transfer, which suppresses the action until that moment passes.
                    If .DelayUntilUtc.HasValue Then
                        If .DelayUntilUtc.Value > DateTime.UtcNow Then
                            resolvedAction = PlayoutBackupActionEnum.Unknown
                            delayed = True
                        End If
                    End If


                    ' Twenty attempts overrides any delay: the row becomes Unknown and not
                    ' delayed, so it is marked Processed and removed below instead of being
                    ' retried. The same limit of 20 is applied in FileSystemOperationCompleted.
                    If .UploadAttemptCount >= 20 Then
                        resolvedAction = PlayoutBackupActionEnum.Unknown
                        delayed = False
                    End If
                    .Action = resolvedAction

                    If .Action = PlayoutBackupActionEnum.Unknown AndAlso delayed = False Then
                        .State = SyncDbRowStateEnum.Processed
                    End If

                    ' Rows resolved to Delete are returned along with Create rows, so callers
                    ' get every row whose action is not Unknown.
                    If .Action <> PlayoutBackupActionEnum.Unknown Then
                        .State = SyncDbRowStateEnum.PostProcessed
                        transferFiles.Add(row.Value)
                    ElseIf Not delayed Then
                        removeItems.Add(.MediaId, row.Value)
                    End If
                End If
            End With
        Next
        ' Removal runs after the loop over the collected rows only, so rows that were never
        ' eligible and rows still delayed remain in the dictionary.
        For Each item As KeyValuePair(Of Integer, MediaTransportFile) In removeItems
            Dim removed As MediaTransportFile = item.Value
            rows.TryRemove(item.Key, removed)
        Next
        Return transferFiles
    End Function

    Public Sub LogOperation(operation As FileSystemOperation, fileSystem As FileSystem)
        If operation IsNot Nothing Then
            ' The header holds the file system name, its settings info text and the operation
            ' type; the source and destination parts are appended only when their Path is set.
            Dim log As New StringBuilder($"FileSystemOperation {fileSystem.Name} ({fileSystem.Settings.InfoText}): {operation.OperationType}")
            If operation.Source?.Path IsNot Nothing Then
                log.Append($"{BackupResources.SourceWithCommaText}{operation.Source.Path}\{If(If(operation.Source, Nothing)?.Name, "")}")
            End If
            If operation.Destination?.Path IsNot Nothing Then
                log.Append($"{BackupResources.DestWithCommaText}{operation.Destination.Path}\{If(If(operation.Destination, Nothing)?.Name, "")}")
            End If
            ' Success and failure both write the line to the trace, and a failure also traces the
            ' exception; the line is then passed to AddToLog with False as the second argument.
            If operation.ErrorInfo.Exception Is Nothing Then
                log.Append(BackupResources.StatusOKWithCommaText)
                DebugCode.Append(DebugMode.Trace, log.ToString)
            Else
                log.Append(BackupResources.StatusFailedWithCommaText)
                DebugCode.Append(DebugMode.Trace, log.ToString)
                DebugCode.AppendException(operation.ErrorInfo.Exception)
            End If
            AddToLog(log.ToString(), False)
        End If
    End Sub

    Public Sub FileSystemOperationStarted(operation As FileSystemOperation, fileSystem As FileSystem) Implements IFileSystemOperationCallback.FileSystemOperationStarted
        ' Only operations tagged with a MediaTransportFile are reported here; untagged operations
        ' produce no start message.
        Dim item As MediaTransportFile = TryCast(operation.Tag, MediaTransportFile)
        If item IsNot Nothing Then
            AddToLog(String.Format(BackupResources.StartingOperationForMediaItemText,
                                   operation.OperationType,
                                   fileSystem.Name,
                                   fileSystem.Settings.InfoText,
                                   ModGeneral.ToInvariantString(item.MediaId)), False)
        End If
    End Sub
    Public Sub FileSystemOperationCompleted(operation As FileSystemOperation, theFileSystem As GaldeLio.MyriadSyncCore6.FileSystem) Implements IFileSystemOperationCallback.FileSystemOperationCompleted
        Dim item As MediaTransportFile = TryCast(operation.Tag, MediaTransportFile)
        ' Every completed operation is logged first, whether or not it carries a tagged item.
        LogOperation(operation, theFileSystem)
        If item IsNot Nothing Then
            If operation.ErrorInfo.Exception Is Nothing Then
                Select Case operation.OperationType
                    Case FileSystemOperation.OperationTypeEnum.Upload
                        ' An aborted upload is only logged and does not update LastSyncedMediaId
                        ' or LastSyncedItemDateUtc.
                        If operation.Result = FileSystemOperation.ResultEnum.Aborted Then

                            AddToLog(String.Format(BackupResources.MediaItemBackupAbortedText,
                                                     ModGeneral.ToInvariantString(item.MediaId),
                                                     theFileSystem.Name,
                                                     theFileSystem.Settings.InfoText), True)
                        Else
                            LastSyncedMediaId = item.MediaId
                            LastSyncedItemDateUtc = DateTime.UtcNow
                            ' DidSomething gates only the message; the last-synced id and time are
                            ' already updated for any upload that was not aborted.
                            If operation.DidSomething Then
                                AddToLog(String.Format(BackupResources.MediaItemBackedUpToValueText,
                                                         ModGeneral.ToInvariantString(item.MediaId),
                                                         theFileSystem.Name,
                                                         theFileSystem.Settings.InfoText), True)
                            End If
                        End If
                    Case FileSystemOperation.OperationTypeEnum.Delete
                        If operation.DidSomething Then
                            AddToLog(String.Format(BackupResources.MediaItemDeletedFromValueText,
                                                     ModGeneral.ToInvariantString(item.MediaId),
                                                     theFileSystem.Name,
                                                     theFileSystem.Settings.InfoText), True)
                        End If
                End Select

            Else
                Select Case operation.OperationType
                    Case FileSystemOperation.OperationTypeEnum.Delete
                        ' Delete failures act on rows in PostProcessing, and upload failures below
                        ' act on rows in Processing; a row in any other state only has its attempt
                        ' count raised. Example: a third failed upload while Processing gives
                        ' count 3 and state None, and ResolveFiles retries it no sooner than 30
                        ' seconds later.
                        item.UploadAttemptCount += 1
                        If item.UploadAttemptCount >= 20 Then
                            If item.State = SyncDbRowStateEnum.PostProcessing Then
                                _Changes.TryRemove(item.MediaId, item)
                            End If
                        Else
                            If item.State = SyncDbRowStateEnum.PostProcessing Then
                                item.State = SyncDbRowStateEnum.None
                                item.DelayUntilUtc = Date.UtcNow + TimeSpan.FromSeconds(30)
                            End If
                        End If
                    Case FileSystemOperation.OperationTypeEnum.Upload
                        item.UploadAttemptCount += 1
                        If item.UploadAttemptCount >= 20 Then
                            If item.State = SyncDbRowStateEnum.Processing Then
                                _Changes.TryRemove(item.MediaId, item)
                            End If
                        Else
                            If item.State = SyncDbRowStateEnum.Processing Then
                                item.State = SyncDbRowStateEnum.None
                                item.DelayUntilUtc = Date.UtcNow + TimeSpan.FromSeconds(30)
                            End If
                        End If
                End Select

            End If
        End If
        ' Error reporting covers every failed operation, tagged or not. The message depends on the
        ' operation type: Delete, GetItems (a folder listing), or anything else, which is reported
        ' as a backup error.
        If operation.ErrorInfo.Exception IsNot Nothing Then
            DebugCode.AppendException(operation.ErrorInfo.Exception)
            Dim fileErr As NotificationCache.ErrorInfo
            If operation.OperationType = FileSystemOperation.OperationTypeEnum.Delete Then
                Dim errText As String = String.Format(BackupResources.ErrorDeletingFromErrorText,
                                                        operation.Source?.Name,
                                                        theFileSystem.Name,
                                                        theFileSystem.Settings.InfoText,
                                                        operation.ErrorInfo.Exception.Message)
                AddToLog(errText, True)
            ElseIf operation.OperationType = FileSystemOperation.OperationTypeEnum.GetItems Then
                Dim errText As String = String.Format(BackupResources.ErrorListingFolderValueText,
                                                                                                operation.Source?.Path,
                                                                                                theFileSystem.Settings.InfoText,
                                                                                                operation.ErrorInfo.Exception.Message)
                AddToLog(errText, True)
            Else
                Dim errText As String = String.Format(BackupResources.ErrorBackingUpItemToValueText,
                                        operation.Source?.Name,
                                        theFileSystem.Name,
                                        theFileSystem.Settings.InfoText,
                                          operation.ErrorInfo.Exception.Message)

                AddToLog(errText, True)
            End If
            fileErr = New NotificationCache.ErrorInfo
            fileErr.DateTimeUtc = DateTime.UtcNow
            fileErr.Exception = operation.ErrorInfo.Exception
            fileErr.FileSystem = theFileSystem
            fileErr.Filename = operation.Destination?.Name
            ' An authentication error marks both the file system and its settings as
            ' unauthenticated, and flags the cache entry as having stopped the file system.
            If operation.ErrorInfo.IsAuth Then
                fileErr.IsAuth = True
                fileErr.FileSystemStopped = True
                theFileSystem.HasValidAuthentication = False
                theFileSystem.Settings.IsAuthenticated = False
            End If
            ' Aborted operations never reach the notification cache. Others reach it only when
            ' AttemptCount equals the configured OperationAttemptCount, so attempts below that
            ' count add nothing.
            If operation.Result <> FileSystemOperation.ResultEnum.Aborted Then
                If operation.AttemptCount = theFileSystem.Settings.OperationAttemptCount Then
                    _NotifyCache.AddError(fileErr)
                End If
            End If
        End If
        ' Streams on both ends are disposed here whatever the outcome.
        If operation.Source?.EntityStream IsNot Nothing Then
            operation.Source.EntityStream.Dispose()
        End If
        If operation.Destination?.EntityStream IsNot Nothing Then
            operation.Destination.EntityStream.Dispose()
        End If
        ' The token source is always dropped from _CancellationSources, but it is disposed only
        ' when the operation's DisposeCancelTokenSource flag asks for it.
        _CancellationSources.Remove(operation.CancelTokenSource)
        If operation.DisposeCancelTokenSource Then

            operation.CancelTokenSource?.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Token sources belonging to operations; FileSystemOperationCompleted removes each one when
    ''' its operation completes.
    ''' </summary>
    Private _CancellationSources As New List(Of CancellationTokenSource)
    ''' <summary>
    ''' Pending change rows; FileSystemOperationCompleted removes entries using the item's MediaId
    ''' as the key once 20 attempts are reached.
    ''' </summary>
    Private _Changes As ConcurrentDictionary(Of Integer, MediaTransportFile)
    ''' <summary>
    ''' Invoked while a file system operation is going. 
    ''' </summary>
    Public Sub StatusMessage(message As String, operation As FileSystemOperation, fileSystem As FileSystem) Implements IFileSystemOperationCallback.StatusMessage
        AddToLog(message, True)
    End Sub

    Public Sub LogTransferAction(prefix As String, item As MediaTransportFile, Optional addToUI As Boolean = True)
        ' Each nullable date is written in local time, or left empty when it has no value, so
        ' every line carries the same fields in the same order.
        Dim msg As New StringBuilder($"{prefix}: {item.Filename} ")
        msg.Append($"{NameOf(item.CloudId)}:{item.CloudId}, ")
        msg.Append($"{NameOf(item.CloudExists)}:{item.CloudExists}, ")
        msg.Append($"CloudDeleted local:{If(item.CloudDeletedUtc.HasValue, item.CloudDeletedUtc.Value.ToLocalTime, "")}, ")
        msg.Append($"CloudModified local:{If(item.CloudModifiedUtc.HasValue, item.CloudModifiedUtc.Value.ToLocalTime, "")}, ")
        msg.Append($"{NameOf(item.LocalExists)}:{item.LocalExists}, ")
        msg.Append($"LocalDeleted local:{If(item.LocalDeletedUtc.HasValue, item.LocalDeletedUtc.Value.ToLocalTime, "")}, ")
        msg.Append($"LocalModified local:{If(item.LocalModifiedUtc.HasValue, item.LocalModifiedUtc.Value.ToLocalTime, "")}, ")
        DebugCode.Append(DebugMode.Trace, msg.ToString)
        AddToLog(msg.ToString(), addToUI)
    End Sub

    Private _Settings As PlayoutBackupSettings
    Public Property Settings() As PlayoutBackupSettings
        Get
            Return _Settings
        End Get
        Set(ByVal value As PlayoutBackupSettings)

            ' When the current value is Nothing, the new value is always stored and the event
            ' raised, even if the new value is also Nothing; later assignments apply only when
            ' Equals reports a difference.
            If _Settings Is Nothing OrElse Not _Settings.Equals(value) Then
                _Settings = value
                NotifyPropertyChanged(NameOf(Settings))

            End If
        End Set
    End Property

    Protected _CheckingInProgress As Boolean
    Public Property CheckingInProgress() As Boolean
        Get
            Return _CheckingInProgress
        End Get
        Protected Set(value As Boolean)
            ' Unlike Status, which refreshes only CheckNowCommand, this refreshes every
            ' DelegateCommand on the object.
            If Not _CheckingInProgress.Equals(value) Then
                _CheckingInProgress = value
                NotifyPropertyChanged(NameOf(CheckingInProgress))
                HelperWpf.RaiseAllDelegateCommandCanExecutes(Me)
            End If
        End Set
    End Property

    Private _Status As SyncProviderStatusEnum = SyncProviderStatusEnum.Stopped
    Public Property Status() As SyncProviderStatusEnum
        Get
            Return _Status
        End Get
        Protected Set(ByVal value As SyncProviderStatusEnum)
            ' Besides updating StatusText, entering Stopped or Started also writes a log entry;
            ' Terminating and Starting only change the text.
            If Not _Status.Equals(value) Then
                _Status = value
                NotifyPropertyChanged(NameOf(Status))
                CheckNowCommand.RaiseCanExecuteChanged()
                Select Case _Status
                    Case SyncProviderStatusEnum.Terminating
                        StatusText = GeneralResources.StoppingText
                    Case SyncProviderStatusEnum.Stopped
                        AddToLog(BackupResources.PlayoutBackupStoppedText, True)
                        StatusText = GeneralResources.StoppedText
                    Case SyncProviderStatusEnum.Starting
                        StatusText = GeneralResources.StartingText
                    Case SyncProviderStatusEnum.Started
                        AddToLog(BackupResources.PlayoutBackupStartedText, True)
                        StatusText = GeneralResources.MonitoringText
                End Select
            End If
        End Set
    End Property
    Private _StatusText As String
    Public Property StatusText() As String
        Get
            Return _StatusText
        End Get
        Set(ByVal value As String)
            ' Follows the same rule as Settings: a Nothing current value always accepts the new
            ' one and raises the event.
            If _StatusText Is Nothing OrElse Not _StatusText.Equals(value) Then
                _StatusText = value
                NotifyPropertyChanged(NameOf(StatusText))
            End If
        End Set
    End Property

    Protected _mainCancelTokenSource As CancellationTokenSource
    Protected _syncEvent As ManualResetEventSlim
    Protected _deletedMedia As MediaSyncDeletedMedia

    Private _waitUntil As Dictionary(Of FileSystem, Date?)
    Protected _lastTokenCheckUtc As DateTime
    Protected _lastCloudStorageCheckUtc As DateTime
    Protected _lastTransferDBBackupsUtc As DateTime
    Private _lastFullSyncUtc As DateTime
    Private _isFullSync As Boolean
    Protected _syncTask As Task
    Private _tempFiles As Dictionary(Of Integer, String)

    Protected ReadOnly _lock As New Object

    Protected _localDeletionPollInterval As TimeSpan
    Protected _lastSyncDateUtc As Date?

    Private _lastDeletedMediaReadUtc As Date
    Private _IsEnabled As Boolean
    Private _CanUserSync As Boolean = True
    Private _LastSyncedMediaId As Integer?
    Private _LastSyncedItemDateUtc As DateTime?
    Private _NotifyCache As NotificationCache

    Protected _Logging As New AppLog
    Private disposedValue As Boolean
End Class
End Namespace
