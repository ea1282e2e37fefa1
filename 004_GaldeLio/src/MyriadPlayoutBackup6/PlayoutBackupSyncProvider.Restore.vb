Imports System.Collections.Concurrent
Imports GaldeLio.MyriadSyncCore6

Namespace MyriadPlayoutBackup6
Partial Public Class PlayoutBackupSyncProvider

    ''' <summary>
    ''' The transport files a destination holds in its media folder.
    ''' </summary>
    Public Async Function ReadBackedUpMediaAsync(fs As FileSystem) As Task(Of List(Of FileSystemItem))
        ' The destination is opened only when it is not already open, using its own settings
        ' together with the provider's settings.
        If Not fs.IsOpen Then Await fs.OpenAsync(fs.Settings, Settings)
        Dim listing As New FileSystemOperation With {
            .OperationType = FileSystemOperation.OperationTypeEnum.GetItems,
            .Source = New FileSystemItem("") With {.Path = $"{ROOT_FOLDER}\Media"}
        }
        Await fs.RunOperationAsync(listing)
        ' A listing error is logged but not thrown, so whatever ResultItems holds is still
        ' filtered and returned.
        If listing.ErrorInfo.Exception IsNot Nothing Then
            AddToLog(String.Format(My.Resources.BackupResources.ErrorListingFolderValueText, listing.Source.Path, fs.Settings.InfoText, listing.ErrorInfo.Exception.Message), True)
        End If
        ' Only files ending in .zip, in any case, are kept, sorted by name.
        Return listing.ResultItems.Where(Function(i) i.IsFile AndAlso i.Name.EndsWith(".zip", StringComparison.OrdinalIgnoreCase)).OrderBy(Function(i) i.Name).ToList
    End Function

    ''' <summary>
    ''' Downloads the chosen transport files and imports them into the media library through
    ''' ImportMediaAsync. Returns how many items were restored.
    ''' </summary>
    Public Async Function RestoreMediaAsync(fs As FileSystem, items As IEnumerable(Of FileSystemItem)) As Task(Of Integer)
        Dim restore As New ConcurrentDictionary(Of Integer, MediaTransportFile)
        For Each item In items
            Dim mediaId As Integer
            ' The file name must parse as a whole number to become the media id: "1234.zip" gives
            ' 1234, while "notes.zip" is skipped.
            If Not Integer.TryParse(IO.Path.GetFileNameWithoutExtension(item.Name), mediaId) Then Continue For
            Dim tempFile = GetTempFilename(".zip")
            Dim download As New FileSystemOperation With {
                .OperationType = FileSystemOperation.OperationTypeEnum.Download,
                .Source = item,
                .Destination = New FileSystemItem(IO.Path.GetFileName(tempFile)) With {.Path = IO.Path.GetDirectoryName(tempFile)}
            }
            Await fs.RunOperationAsync(download)
            If download.Result = FileSystemOperation.ResultEnum.Success Then
                ' Marking the entry Ready is what makes ImportMediaAsync pick it up.
                restore.TryAdd(mediaId, New MediaTransportFile(mediaId) With {.TempFile = tempFile, .State = SyncDbRowStateEnum.Ready})
            Else
                ' A failed download is logged and never added, so it is neither imported nor
                ' counted.
                AddToLog(String.Format(My.Resources.BackupResources.TimeErrorMessageText, item.Name, download.ErrorInfo.Exception?.Message), True)
            End If
        Next
        Await ImportMediaAsync(restore)
        ' Each downloaded temp file is deleted after the import pass, whether or not its import
        ' succeeded.
        For Each tf In restore.Values
            IO.File.Delete(tf.TempFile)
        Next
        ' ImportMediaAsync moves an item to Unchecked only when its import succeeds, so this count
        ' is the number restored; failed items stay Ready.
        Return restore.Values.Where(Function(tf) tf.State = SyncDbRowStateEnum.Unchecked).Count
    End Function

End Class
End Namespace
