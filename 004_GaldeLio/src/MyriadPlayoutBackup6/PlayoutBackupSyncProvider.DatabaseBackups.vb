' Uploads the top-level .bak files from a local source folder to every authenticated destination
' file system, after first making sure the Myriad6 folder tree exists on destinations that need
' directories created in advance. Files are handled one at a time; each file is sent to all
' authenticated file systems in parallel, and a CountdownEvent holds the loop until every file
' system has finished that file. Progress and errors go to AddToLog, and cancellation comes from
' _mainCancelTokenSource or from a token source registered in _CancellationSources. A helper sends
' notifications through the database's notification manager and logs any failure text.
Imports System.ComponentModel
Imports System.Threading
Imports GaldeLio.Common6.AudioConversion
Imports GaldeLio.Common6.Progress
Imports GaldeLio.Directory6
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.Notifications
Imports GaldeLio.MyriadSyncCore6

Namespace MyriadPlayoutBackup6

    Partial Public Class PlayoutBackupSyncProvider
        Implements IDisposable
        Implements IMediaSyncGroupCallback
        Implements IFileSystemOperationCallback
        Implements INotifyPropertyChanged

#Region "Friend members"
#End Region

#Region "Private members"
#End Region

#Region "INotifyPropertyChanged"
#End Region

#Region "IMediaSyncGroupCallback"
#End Region

#Region "IFileSystemOperationCallback"
#End Region

#Region "Private methods"

        ''' <summary>
        ''' Returns True only when the number of folders found or created equals the number of
        ''' enabled file systems times the four required folders. For example, two enabled file
        ''' systems need eight. File systems skipped by the checks below add nothing to that count.
        ''' </summary>
        Private Async Function EnsureRequiredFoldersAsync() As Task(Of Boolean)
            ' Parents come before children, so each folder's parent already exists when the folder
            ' is created.
            Dim requiredFolders = New List(Of String)
            requiredFolders.Add("Myriad6")
            requiredFolders.Add("Myriad6\Media")
            requiredFolders.Add("Myriad6\SqlBackups")
            ' The machine name is upper-cased, so every destination gets the same per-computer
            ' folder name regardless of the name's casing.
            requiredFolders.Add($"Myriad6\SqlBackups\{My.Computer.Name.ToUpper}")

            Dim foldersCreated = 0
            For Each fs In Settings.EnabledFileSystems
                If Not fs.Settings.IsAuthenticated Then Continue For
                If _mainCancelTokenSource.IsCancellationRequested Then Exit For
                ' Unauthenticated file systems and those that don't need pre-created directories
                ' are skipped. Cancellation stops the whole loop.
                If Not fs.MustPrecreateDirectories Then Continue For

                Try
                    ' Inside the Try, so an unreachable destination is logged and the others go on.
                    Await fs.VerifyAccessAsync

                    For Each requiredFolder In requiredFolders
                        ' The folder is split into parent path and leaf name. For example,
                        ' "Myriad6\SqlBackups\HOST" gives Path "Myriad6\SqlBackups" and Name
                        ' "HOST".
                        Dim newFolderOp = New FileSystemOperation With {
                            .Source = New FileSystemItem With {.Name = System.IO.Path.GetFileName(requiredFolder), .Path = System.IO.Path.GetDirectoryName(requiredFolder)},
                            .CancelTokenSource = _mainCancelTokenSource,
                            .OperationType = FileSystemOperation.OperationTypeEnum.GetItems
                        }
                        Dim checkResult = Await fs.RunOperationAsync(newFolderOp)
                        ' Exactly one returned item means the folder is already there, so it
                        ' counts as present and no create is attempted.
                        If newFolderOp.ResultItems.Count = 1 Then
                            foldersCreated += 1
                            Continue For
                        End If
                        If _mainCancelTokenSource.IsCancellationRequested Then Exit For

                        ' For a create, the new folder's name goes in Destination and its parent
                        ' path goes in Source.
                        Dim createFolderOp = New FileSystemOperation With {
                            .Destination = New FileSystemItem With {.Name = System.IO.Path.GetFileName(requiredFolder)},
                            .Source = New FileSystemItem With {.Path = System.IO.Path.GetDirectoryName(requiredFolder)},
                            .CancelTokenSource = _mainCancelTokenSource,
                            .OperationType = FileSystemOperation.OperationTypeEnum.CreateFolderAsync
                        }
                        Dim result = Await fs.RunOperationAsync(createFolderOp)
                        ' A failed create is logged but doesn't stop the remaining folders. Only a
                        ' successful create adds to the count.
                        If createFolderOp.ErrorInfo.Exception IsNot Nothing Then
                            AddToLog(String.Format(MyriadDatabaseCore6.My.Resources.BackupResources.CouldNotCreateFolderOnValueText, requiredFolder, fs.Name, createFolderOp.ErrorInfo.Exception.Message), True)
                        Else
                            foldersCreated += 1
                        End If
                        If _mainCancelTokenSource.IsCancellationRequested Then Exit For
                    Next
                Catch ex As OperationCanceledException
                    ' Cancellation ends the work on all file systems. Any other exception is
                    ' logged, and the loop goes on to the next file system.
                    Exit For
                Catch ex As Exception
                    AddToLog(String.Format(MyriadDatabaseCore6.My.Resources.BackupResources.FailedToCreateFolderErrorText, fs.Name, ex.Message), True)
                End Try
            Next

            Return (foldersCreated.Equals(Settings.EnabledFileSystems.Count * requiredFolders.Count))
        End Function

        ''' <summary>
        ''' Creates a backup of the database by uploading it to file systems configured in the settings
        ''' </summary>
        Public Async Function BackupDatabaseBackupsAsync(fileSystems As List(Of FileSystem)) As Task
            Dim sourceFolder = Settings.TransferDBBackupsSourcePath
            If Not IO.Directory.Exists(sourceFolder) Then
                AddToLog(String.Format(MyriadDatabaseCore6.My.Resources.BackupResources.SourceFolderForDatabaseBackupsNotFoundText, sourceFolder), True)
                Return
            End If
            ' Nothing is uploaded unless at least one enabled file system is open.
            If Settings.EnabledFileSystems.Where(Function(fs) fs.IsOpen).Count.Equals(0) Then Return

            If _mainCancelTokenSource.IsCancellationRequested Then Return

            Await EnsureRequiredFoldersAsync()

            ' Only the top level of the source folder is searched, and only for *.bak files.
            Dim files = My.Computer.FileSystem.GetFiles(sourceFolder, FileIO.SearchOption.SearchTopLevelOnly, "*.bak")
            If files.Any Then
                Dim useSpecificFiles = BackupAppContext.Current.BackupEngine.IgnoreSqlBackupFilenames
                Dim backupFiles As List(Of String) = Nothing
                ' When the ignore list has entries, files whose backup name is on that list are
                ' left out. When it is empty, every top-level .bak file is uploaded.
                If useSpecificFiles.Any Then
                    backupFiles = files.Where(Function(f) Not useSpecificFiles.Contains(DBBackupFile.BackupNameFromPath(f))).ToList()
                Else
                    backupFiles = files.ToList
                End If
                If backupFiles.Any Then
                    AddToLog(MyriadDatabaseCore6.My.Resources.BackupResources.StartedUploadingDatabaseBackupsText, True)
                    Dim countdown As CountdownEvent = Nothing
                    ' Incremented with Interlocked, because the upload lambdas for different file
                    ' systems run at the same time.
                    Dim newerBackupFound As Integer
                    Dim authenticatedFileSystems = Settings.EnabledFileSystems.Where(Function(fs) fs.Settings.IsAuthenticated).ToList
                    Using cts = New CancellationTokenSource
                        ' This token source is registered for the length of the upload loop and
                        ' removed at the end. It is the one passed to every upload and rename
                        ' operation.
                        _CancellationSources.Add(cts)
                        For Each fileWithPath In backupFiles
                            If cts.IsCancellationRequested Then Exit For

                            ' A new countdown is created for each file, with one count per
                            ' authenticated file system. The previous file's one is disposed first.
                            countdown?.Dispose()
                            countdown = New CountdownEvent(authenticatedFileSystems.Count)
                            ' Each Async Sub returns to Parallel.ForEach at its first Await, so
                            ' ForEach can finish before the uploads do. The countdown Wait below
                            ' is what blocks until all file systems are done.
                            Parallel.ForEach(authenticatedFileSystems,
                                Async Sub(fs)
                                    Dim reauthenticate = False
                                    Try
                                        ' Backups are placed under SqlBackups in a folder named
                                        ' after this computer, upper-cased.
                                        Dim destination = $"{ROOT_FOLDER}\SqlBackups\{My.Computer.Name.ToUpper}"
                                        Dim uploadOp = New FileSystemOperation With {
                                            .Destination = New FileSystemItem With {.Name = System.IO.Path.GetFileName(fileWithPath), .Path = destination},
                                            .Source = New FileSystemItem With {.Name = System.IO.Path.GetFileName(fileWithPath), .Path = System.IO.Path.GetDirectoryName(fileWithPath)},
                                            .CancelTokenSource = cts,
                                            .OperationType = FileSystemOperation.OperationTypeEnum.Upload,
                                            .AdditionalSettings = New KeyValuePair(Of String, Object)(FileSystemOperation.OptionNameCopyJumpList, True)
                                        }
                                        Dim result = Await fs.RunOperationAsync(uploadOp)
                                        If uploadOp.ErrorInfo.Exception Is Nothing Then
                                            If uploadOp.ResultItems.Any Then
                                                Dim destItem = uploadOp.ResultItems.First
                                                If destItem IsNot Nothing Then
                                                    ' Counts every successful upload that returned an
                                                    ' item, summed across file systems. Zero means
                                                    ' nothing new was uploaded anywhere.
                                                    Interlocked.Increment(newerBackupFound)
                                                    Dim newBackupName = destItem.Name
                                                    If newBackupName.StartsWith("A-") AndAlso newBackupName.Contains("D-") AndAlso newBackupName.EndsWith(".bak") Then
                                                        ' The new name is "D_" plus the text after the first
                                                        ' dot that follows "D-". For example,
                                                        ' "A-1D-2.main.bak" becomes "D_main.bak".
                                                        newBackupName = "D_" & newBackupName.Substring(newBackupName.IndexOf(".", newBackupName.IndexOf("-", newBackupName.IndexOf("D-"))) + 1)
                                                        Await fs.RunOperationAsync(New FileSystemOperation With {.OperationType = FileSystemOperation.OperationTypeEnum.RenameAsync, .Source = destItem, .Destination = New FileSystemItem With {.Name = newBackupName}, .CancelTokenSource = cts})
                                                    End If
                                                End If
                                            End If
                                        Else
                                            AddToLog(String.Format(My.Resources.BackupResources.ErrorBackingUpItemToValueText, uploadOp.Source.Name, fs.Name, fs.Settings.InfoText, uploadOp.ErrorInfo.Exception.Message), True)
                                        End If
                                    Catch ex As Exception
                                        ' The error is logged and that file system gets no upload
                                        ' for this file. Reauthentication is requested only for an
                                        ' AggregateException whose first inner exception has the
                                        ' type name "ServiceException".
                                        AddToLog(String.Format(My.Resources.BackupResources.ErrorBackingUpItemToValueText, IO.Path.GetFileName(fileWithPath), fs.Name, fs.Settings.InfoText, ex.Message), True)
                                        reauthenticate = TypeOf ex Is AggregateException AndAlso TryCast(ex, AggregateException).InnerExceptions.First.GetType.Name.Equals("ServiceException")
                                    Finally
                                        ' Signalling in Finally makes every file system count
                                        ' down, even after an exception, so the Wait can't hang on
                                        ' a failed upload.
                                        countdown.Signal()
                                    End Try
                                    ' Reauthentication runs after the signal, so it doesn't hold
                                    ' up the wait. The next file can start before it completes.
                                    If reauthenticate Then
                                        Await fs.AuthenticateAsync()
                                    End If
                                End Sub)
                            Try
                                ' Any exception from Wait is swallowed, so the loop always moves
                                ' on to the next file.
                                countdown.Wait()
                            Catch ex As Exception
                            End Try
                        Next
                        _CancellationSources.Remove(cts)
                    End Using
                    ' Disposes the countdown left over from the last file. Earlier ones are
                    ' disposed at the top of the loop.
                    countdown?.Dispose()

                    ' Logged once, when no file reached any file system with a result item.
                    If newerBackupFound.Equals(0) Then
                        AddToLog(MyriadDatabaseCore6.My.Resources.BackupResources.NoNewerDatabaseBackupsText, True)
                    End If

                    AddToLog(MyriadDatabaseCore6.My.Resources.BackupResources.FinishedUploadingDatabaseBackupsText, True)
                End If
            End If
        End Function

        Private Async Function SendNotificationAsync(notifyType As NotificationTypeEnum, params As NotificationParams) As Task
            ' Nothing is passed as the second argument. Only the notification type and params are
            ' supplied.
            Dim result = Await BackupAppContext.Current.BackupEngine.MyriadDatabase.NotificationManager.SendNotificationAsync(notifyType, Nothing, params)
            ' In Visual Basic, a string comparison treats Nothing as an empty string, so this is
            ' True only when there is failure text.
            If result.FailOrExceptionMessage > "" Then
                AddToLog($"Could not send notification ({params.Title}):{result.FailOrExceptionMessage}")
            End If
        End Function

#End Region

    End Class

End Namespace
