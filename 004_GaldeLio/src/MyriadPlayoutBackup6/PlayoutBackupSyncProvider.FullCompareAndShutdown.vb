' Builds a full backup check by merging the media reported by every sync group with the locally
' deleted media into the shared _Changes dictionary, then hands that set to SyncFilesAsync. Each
' present item is flagged for export and each deleted item for no export, with state reset to
' None. ShutdownAsync cancels the main token, stops the groups, closes the file systems and clears
' the remaining cancellation sources, then awaits the running sync task before reporting Stopped.
' ReadLocalDeletedMediaAsync reads deleted rows and keeps only those that some sync group claims.
Imports System.ComponentModel
Imports System.IO
Imports GaldeLio.Common6.Serialization
Imports GaldeLio.Common6.UI
Imports GaldeLio.Common6.WpfDialogs
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.UI
Imports GaldeLio.MyriadDirectory6
Imports GaldeLio.MyriadSyncCore6
Imports GaldeLio.MyriadSyncCore6.Google
Imports GaldeLio.Common6
Imports GaldeLio.My.Resources
Imports System.Windows
Imports System.Xml.Serialization

Namespace MyriadPlayoutBackup6
Partial Public Class PlayoutBackupSyncProvider
    Implements IDisposable, IMediaSyncGroupCallback, IFileSystemOperationCallback, INotifyPropertyChanged
    'BE CAREFUL OF DEADLOCKS ! (call code outside of database etc)

#Region "Methods"

    Public Async Function RunFullCompareBackupAsync() As Task
        Const DebugFunctionName = NameOf(RunFullCompareBackupAsync)
        Using b = New DebugFunctionBoundary(ClassName, DebugFunctionName)

            Await Task.CompletedTask

            AddToLog(BackupResources.StartedFullBackupCheckText, True)
            StatusText = DatabaseResources.ReadingLocalMediaEllipsisText

            'read the list of all items online and compare against list offline
            Dim onlineMedia As New List(Of MediaItemModifiedInfo)
            For Each g In Settings.MediaSyncItems
                Dim groupMedia = Await g.GetMediaItemsAsync(False)
                If groupMedia IsNot Nothing AndAlso groupMedia.Any Then
                    ' Except drops items already gathered from an earlier group, judged by the
                    ' equality of MediaItemModifiedInfo, so an item reported by two groups is
                    ' added once.
                    Dim newMedia = groupMedia.Except(onlineMedia)
                    For Each item In newMedia
                        ' An item is kept only if IsMediaIdForBackup accepts its ID against all
                        ' the sync groups.
                        If IsMediaIdForBackup(item.MediaId, Settings.MediaSyncItems) Then onlineMedia.Add(item)
                    Next
                End If
            Next

            'add local backup files
            For Each local In onlineMedia
                Dim existsFile As MediaTransportFile = Nothing
                ' An existing entry is reused so its flags are overwritten rather than the ID
                ' being entered twice.
                If _Changes.ContainsKey(local.MediaId) Then
                    existsFile = _Changes(local.MediaId)
                Else
                    existsFile = New MediaTransportFile(local.MediaId)
                    _Changes.TryAdd(local.MediaId, existsFile)
                End If
                With existsFile
                    .LocalExists = True
                    .LocalModifiedUtc = local.LastModifiedUtc
                    .ExportTransportFile = True
                    .State = SyncDbRowStateEnum.None
                End With
            Next

            StatusText = BackupResources.ReadingLocalDeletedMediaEllipsisText
            ' Passing False with the minimum SQL date asks for every deleted item, not just those
            ' since the last sync.
            Dim deletedItems = Await ReadLocalDeletedMediaAsync(False, SqlTypes.SqlDateTime.MinValue)
            ' This pass runs after the present-media pass, so an ID found in both lists ends with
            ' LocalExists and ExportTransportFile both False.
            For Each local In deletedItems
                Dim existsFile As MediaTransportFile = Nothing
                If _Changes.ContainsKey(local.MediaId) Then
                    existsFile = _Changes(local.MediaId)
                Else
                    existsFile = New MediaTransportFile(local.MediaId)
                    _Changes.TryAdd(local.MediaId, existsFile)
                End If
                With existsFile
                    .LocalExists = False
                    .LocalDeletedUtc = local.DeletedDateUtc
                    .ExportTransportFile = False
                    .State = SyncDbRowStateEnum.None
                End With
            Next

            Await SyncFilesAsync()

            AddToLog(BackupResources.FinishedFullBackupCheckText, True)
            ' The full-sync time is recorded only when SyncFilesAsync returns without throwing.
            _lastFullSyncUtc = DateTime.UtcNow

        End Using
    End Function

    Public Async Function ShutdownAsync() As Task

        Await Task.CompletedTask

        ' Status becomes Terminating before any cancellation, so it shows for the whole shutdown.
        Me.Status = SyncProviderStatusEnum.Terminating

        Me._mainCancelTokenSource?.Cancel()

        'stop each sync group
        For Each g In Me.Settings.MediaSyncItems
            If g.IsInitialised Then g.Stop()
        Next

        'close all file system cloud logins if required
        For Each fs In Settings.EnabledFileSystems
            ' Any operation still running on a file system is cancelled and its token source
            ' disposed before the file system is closed.
            If fs.CurrentOperation?.CancelTokenSource IsNot Nothing Then
                fs.CurrentOperation.CancelTokenSource.Cancel()
                fs.CurrentOperation.CancelTokenSource.Dispose()
            End If
            Await fs.CloseAsync()
        Next

        'remove any cancel token sources
        For i = Me._CancellationSources.Count - 1 To 0 Step -1
            Dim source = Me._CancellationSources(i)
            If Not source.IsCancellationRequested Then
                source?.Cancel()
            End If
            Me._CancellationSources.RemoveAt(i)
        Next

        'wait for the syncronisation task to stop
        If _syncTask IsNot Nothing Then
            ' The sync task is awaited only after all tokens are cancelled, so it can end and
            ' Stopped is set after it finishes.
            Await _syncTask
            _syncTask = Nothing
        End If

        ' Clearing these times resets the record of when deleted media and database backups were
        ' last read.
        _lastDeletedMediaReadUtc = Nothing
        _lastTransferDBBackupsUtc = Nothing

        Me._IsEnabled = False
        Me.Status = SyncProviderStatusEnum.Stopped

    End Function

    Public Async Function ReadLocalDeletedMediaAsync(uselastSyncDate As Boolean, deletedAfterUtc As Date) As Task(Of List(Of MediaItemDeletedInfo)) Implements IMediaSyncGroupCallback.ReadLocalDeletedMediaAsync
        Const DebugFunctionName = NameOf(ReadLocalDeletedMediaAsync)
        Using b As New DebugFunctionBoundary(ClassName, DebugFunctionName)

            Dim allItemsDeletedAfterUTc As New List(Of MediaItemDeletedInfo)
            Dim deleted As New List(Of MediaItemDeletedInfo)

            'check local database table for deleted media
            Try

                ' SQL datetime cannot hold earlier values, so an earlier cutoff such as
                ' Date.MinValue is raised to the SQL minimum before the query.
                If deletedAfterUtc < System.Data.SqlTypes.SqlDateTime.MinValue.Value Then
                    deletedAfterUtc = SqlTypes.SqlDateTime.MinValue.Value
                End If

                allItemsDeletedAfterUTc.AddRange(Await _deletedMedia.GetDeletedItemsAsync(uselastSyncDate, deletedAfterUtc))

                'filter by what is needed
                If allItemsDeletedAfterUTc.Any Then StatusText = BackupResources.ReadingDeletedMediaEllipsisText

                For Each i In allItemsDeletedAfterUTc

                    StatusText = String.Format(BackupResources.ReadingDeletedMediaValueEllipsisText, ToInvariantString(i.MediaId))
                    ' An item is kept when any sync group claims its ID, and dropped when none
                    ' does.
                    If Settings.MediaSyncItems.Where(Function(x As MediaSyncGroupBase) x.IsMediaIdForThisSyncGroup(i.MediaId)).FirstOrDefault IsNot Nothing Then
                        deleted.Add(i)
                    End If

                Next

            Catch ex As Exception
                ' A failure is logged and the method returns whatever was filtered before it,
                ' possibly an empty list, instead of throwing.
                AddToLog(String.Format(BackupResources.FailedToCheckForDeletedItemsValueText, ex.Message), True)
                b.AppendException(ex)
            End Try

            For Each d In deleted
                b.Append(String.Format("Found Media Id {0} deleted", ToInvariantString(d.MediaId)))
            Next

            ' Status returns to monitoring whether or not the read failed.
            StatusText = GeneralResources.MonitoringText

            Return deleted

        End Using

    End Function

#End Region

End Class
End Namespace
