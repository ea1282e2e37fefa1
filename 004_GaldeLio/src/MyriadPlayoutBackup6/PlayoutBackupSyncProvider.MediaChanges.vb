' Keeps the backup's queue of pending media changes up to date and produces the zip transport
' files that are later copied to the configured file systems. Each change notification from a
' media sync group is merged into the shared _Changes collection, keyed by media id, so every
' media item has at most one queued entry. Before any work is scheduled, the local Myriad database
' can be checked for reachability. A transport file is exported only for entries flagged with
' ExportTransportFile, and a successful export clears that flag.
Imports GaldeLio.Common6
Imports GaldeLio.Localisation
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadSyncCore6
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Windows.Threading
Imports System.IO.Compression
Imports System.Data.SqlClient

Namespace MyriadPlayoutBackup6

Partial Public Class PlayoutBackupSyncProvider
    Implements IDisposable, IMediaSyncGroupCallback, IFileSystemOperationCallback, INotifyPropertyChanged

    Private Async Function CheckLocalMyriadIsAvailableAsync() As Task
        Try
            ' The connection is opened and disposed at once, so reaching End Using is the whole
            ' test.
            Using con = Await BackupAppContext.Current.BackupEngine.MyriadDatabase.FileLocations.SqlConnectionSettings.GetDatabaseConnectionAsync(BackupAppContext.Current.BackupEngine.MyriadDatabase.DatabaseName, True)
                'Just checking that the Myriad Database is available
            End Using
        Catch ex As Exception
            AppendException(ex)
            ' Any connection failure is logged and then reported as a CloudStateException, so
            ' callers only need to handle one exception type.
            Throw New CloudStateException(String.Format(My.Resources.BackupResources.CouldNotConnectToMyriadDatabaseNameText, ex))
        End Try
    End Function

    ''' <summary>
    ''' This Async Sub cannot be awaited by the caller, so AddModifiedGroupAsync catches errors
    ''' itself.
    ''' </summary>
    Public Async Sub OnMyriadMediaChanged(group As MediaSyncGroupBase) Implements IMediaSyncGroupCallback.OnMyriadMediaChanged
        Await AddModifiedGroupAsync(group)
    End Sub

    Friend Async Function AddModifiedGroupAsync(item As MediaSyncGroupBase) As Task
        ' Notifications are ignored unless the provider is Started or when the group is Nothing,
        ' and the group is not re-initialised in either case.
        If Me.Status = SyncProviderStatusEnum.Started Then
            If item IsNot Nothing Then
                DebugMode = EnterMethod("Sync Group: {0} has detected changes", item.Description)
                Try
                    Dim items = Await item.GetMediaItemsAsync()
                    Append("{0} items modified", items.Count)
                    ' Processing in ascending MediaId order gives a repeatable order for the queue
                    ' and the log.
                    For Each changedItem In items.OrderBy(Function(m) m.MediaId)
                        Append("Checking/adding Media {0} is in queued changes list", changedItem.MediaId)
                        Dim mtf As MediaTransportFile = (From kvp In _Changes Where kvp.Value.MediaId = changedItem.MediaId Select kvp.Value).FirstOrDefault
                        If mtf Is Nothing Then
                            Append("Adding new item to transport '{0}'", changedItem.MediaId)
                            mtf = New MediaTransportFile(changedItem.MediaId)
                            _Changes.TryAdd(changedItem.MediaId, mtf)
                        ElseIf mtf.LocalExists = False Then
                            AddToLog(String.Format(My.Resources.BackupResources.DeletionOfMediaCancelledNewMediaToBackupText, ToInvariantString(mtf.MediaId)))
                        End If
                        mtf.LocalModifiedUtc = changedItem.LastModifiedUtc
                        mtf.LocalExists = True
                        mtf.ExportTransportFile = True
                        mtf.DelayUntilUtc = Date.MinValue
                        'Cancel any copy of the transport file to cloud
                        For Each fs In Settings.EnabledFileSystems
                            ' Any upload of the same file name that is already running is
                            ' cancelled, compared case-insensitively, so an older copy does not
                            ' finish after newer content. An operation with no CancelTokenSource
                            ' is left running.
                            If fs.CurrentOperation IsNot Nothing AndAlso
                            fs.CurrentOperation.OperationType = FileSystemOperation.OperationTypeEnum.Upload AndAlso
                            fs.CurrentOperation.Source.Name.ToLower = mtf.Filename.ToLower Then
                                fs.CurrentOperation.CancelTokenSource?.Cancel()
                            End If
                        Next
                        'decide when to schedule
                        If Settings.WriteDelaySeconds > 0 Then
                            ' For example, a delay of 30 and a modification at 10:00:00 give
                            ' 10:00:30. That time is logged only if it is still ahead; a time
                            ' already past is stored without a log line.
                            Dim dueTime = (changedItem.LastModifiedUtc + TimeSpan.FromSeconds(Settings.WriteDelaySeconds))
                            If dueTime > Date.UtcNow Then
                                AddToLog(String.Format(My.Resources.BackupResources.MediaItemQueuedForUploadAfterText, ToInvariantString(changedItem.MediaId), dueTime.ToLocalTime))
                            End If
                            mtf.DelayUntilUtc = dueTime
                        End If
                        mtf.State = SyncDbRowStateEnum.None
                        Append("Media {0} modified: {1}, delayUntil: {2}", changedItem.MediaId, changedItem.LastModifiedUtc.ToLocalTime, mtf.DelayUntilUtc.Value.ToLocalTime)
                    Next
                Catch ex As Exception
                    AddToLog(String.Format(My.Resources.BackupResources.ErrorReadingLocalMediaErrorText, ex.Message))
                    AppendException(ex)
                End Try
                ' These steps run even when reading the items failed, because the Catch above
                ' swallows the error.
                item.Initialise(Me)
                _syncEvent.Set()
                ExitMethod()
            End If
        End If
    End Function

    ''' <summary>
    ''' Creates the Transport File for the specified item on this computer
    ''' </summary>
    Public Async Function CreateTransportFileAsync(item As MediaTransportFile) As Task(Of Boolean)
        DebugMode = EnterMethod("{0} {1}", item.MediaId, item.Action)
        StatusText = String.Format(My.Resources.BackupResources.ExportingMediaValueEllipsisText, ToInvariantString(item.MediaId))
        Dim params As New MyriadMedia.ExportTransportFileParams() With {
            .CompressionLevel = CompressionLevel.NoCompression,
            .Progress = TotalProgress
        }
        ' The Or keeps any default flags and adds the local-copy source option.
        params.Flags = params.Flags Or MyriadMedia.ExportFileParams.ExportFlags.UseLocalCopySourceSystem
        Dim tempFile = GetTempFilename(".zip")
        Dim ret = Await BackupAppContext.Current.BackupEngine.MyriadDatabase.Media.ExportTransportFileAsync(item.MediaId, tempFile, params)
        ' On failure the export flag stays True and TempFile is left unchanged, so the item is
        ' still marked for export.
        If ret Then
            item.TempFile = tempFile
            item.ExportTransportFile = False
        End If
        ExitMethod("Ret:{0} temp: {1}", ret, item?.TempFile)
        Return ret
    End Function

End Class

End Namespace
