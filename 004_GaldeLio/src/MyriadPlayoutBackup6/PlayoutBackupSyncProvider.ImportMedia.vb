' Imports downloaded media transport files into the playout database, one at a time in ascending
' key order. Only entries in the Ready state whose temp file exists are processed. Any media item
' that already holds the same id is deleted first, so the import can recreate it. On success the
' entry is marked Unchecked, its local timestamps are refreshed and the last-synced markers are
' updated. On any failure its ImportFailCount grows and the entry stays Ready.
Imports System.Collections.Concurrent
Imports System.ComponentModel

Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadDatabaseCore6.MyriadMedia
Imports GaldeLio.MyriadDatabaseCore6.UI
Imports GaldeLio.MyriadMediaEngineCore6
Imports GaldeLio.Common6

Imports Dropbox.Api.Users
Imports System.IO

Namespace MyriadPlayoutBackup6
Partial Public Class PlayoutBackupSyncProvider
    Implements IDisposable
    Implements INotifyPropertyChanged
    Implements MyriadSyncCore6.IMediaSyncGroupCallback
    Implements MyriadSyncCore6.IFileSystemOperationCallback

#Region " imported transport file export "

    Protected Async Function ImportMediaAsync(ByVal items As ConcurrentDictionary(Of Integer, MyriadSyncCore6.MediaTransportFile)) As Task

        If items Is Nothing Then
            Return
        End If

        If Not items.Any Then
            Return
        End If

        ' Takes a snapshot of the Ready entries sorted by key, so keys 7, 3 and 5 import as 3, 5,
        ' 7, and later changes to the concurrent dictionary do not alter this pass.
        Dim newList = items _
            .Where(Function(kvp) kvp.Value.State = MyriadSyncCore6.SyncDbRowStateEnum.Ready).OrderBy(Function(kvp) kvp.Key).Select(Function(kvp) kvp.Value).ToList

        Dim tf As MyriadSyncCore6.MediaTransportFile

        For i = 0 To newList.Count - 1

            tf = newList(i)

            ' Checks the state again because the entries are shared objects that may have changed
            ' since the snapshot was taken.
            If Not tf.State = MyriadSyncCore6.SyncDbRowStateEnum.Ready Then
                Continue For
            End If

            ' An entry whose temp file is missing is skipped and keeps its state and fail count.
            If File.Exists(tf.TempFile) Then

                Dim res As ImportMediaFileResult = Nothing
                Dim ok As Boolean = True

                'this shouldn't happen, but if the media item already exists, then we will delete it.
                Dim readItemResult = Await BackupAppContext.Current.BackupEngine.MyriadDatabase.Media.ReadItemStatusAsync(tf.MediaId, True)
                If readItemResult IsNot Nothing Then

                    ok = Await BackupAppContext.Current.BackupEngine.MyriadDatabase.Media.DeleteItemAsync(tf.MediaId, Nothing, True)

                End If

                ' ok is false only when an existing item was found and deleting it failed.
                If ok = True Then
                    res = Await BackupAppContext.Current.BackupEngine.MyriadDatabase.Media.ImportTransportFileAsync(tf.MediaId, tf.TempFile, _importTransportFileParams, True)
                Else
                    Dim msg = String.Format(MyriadDatabaseCore6.My.Resources.DatabaseResources.FailedToImportIntoMediaCouldNotDeleteExistingItemValueText, tf.TempFile, tf.MediaId)
                    AddToLog(msg, True)
                    DebugCode.Append(Common6.DebugMode.Important, msg)
                    tf.ImportFailCount += 1
                    Continue For
                End If

                ' res is always assigned here, because the failed-delete branch continues to the
                ' next entry.
                If res.Success = True Then

                    ' Checks again after the awaits; if the state changed meanwhile, the result is
                    ' not applied and the fail count is not reset.
                    If tf.State = MyriadSyncCore6.SyncDbRowStateEnum.Ready Then

                        tf.LocalExists = True
                        tf.LocalModifiedUtc = RoundUpToSecond(res.MediaItem.LastModifiedDateTime.Value.ToUniversalTime)
                        tf.LocalDeletedUtc = Nothing
                        ' Unchecked takes the entry out of the Ready set, so later passes do not
                        ' import it again.
                        tf.State = MyriadSyncCore6.SyncDbRowStateEnum.Unchecked

                        AddToLog(String.Format(Localisation.My.Resources.GeneralResources.ImportedValueText, tf.Filename), True)

                        LastSyncedMediaId = tf.MediaId
                        LastSyncedItemDateUtc = DateTime.UtcNow
                        tf.ImportFailCount = 0

                    End If

                Else
                    Dim msg = String.Format(MyriadDatabaseCore6.My.Resources.BackupResources.FailedToImportValueIntoMediaIdText,
                        tf.TempFile, tf.MediaId, res.FailureReason)
                    AddToLog(msg, True)
                    DebugCode.Append(Common6.DebugMode.Important, msg)
                    ' The state stays Ready, so the next call retries this import.
                    tf.ImportFailCount += 1
                End If

            End If

        Next

    End Function

#End Region

End Class
End Namespace
