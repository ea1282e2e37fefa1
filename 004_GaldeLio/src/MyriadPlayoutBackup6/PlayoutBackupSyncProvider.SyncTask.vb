' Runs the provider's background sync loop. After resetting per-run state, each pass waits up to
' five seconds for a sync signal and polls the local database for deleted media. It then decides
' whether a full compare, a sync of queued changes or a database-backup transfer is due. Before
' that work, each enabled destination is opened, authenticated or verified; a failure puts it into
' a retry wait held in _waitUntil and records an error in the notification cache. The loop ends
' when the status leaves Started or the main cancellation token is cancelled.
Imports System.Threading
Imports Microsoft.Identity.Client
Imports Dropbox.Api
Imports GaldeLio.Common6
Imports GaldeLio.MyriadSyncCore6

Namespace MyriadPlayoutBackup6
Partial Class PlayoutBackupSyncProvider


#Region "Sync Background Thread"

    Private Async Function SyncTask() As Task

        ' Reset first
        For Each fileSystem In Me.Settings.FileSystems
            ' Clears status text left by an earlier run so the UI shows only this run's results.
            fileSystem.LastOperationDescription = Nothing
        Next

        ' Holds the per-destination retry time; a Nothing entry means no wait, because comparing
        ' Nothing with a date gives Nothing, which If treats as False.
        Me._waitUntil = New Dictionary(Of FileSystem, Date?)

        ' Disposes the token source from any earlier run before replacing it, so the cancellation
        ' used by the wait below belongs to this run.
        Me._mainCancelTokenSource?.Dispose()
        Me._mainCancelTokenSource = New CancellationTokenSource

        _tempFiles = New Dictionary(Of Integer, String)
        Me._isFullSync = True

        ' Resetting an existing event drops a signal left from a previous run, so the first pass
        ' is not started early by a stale signal.
        If Me._syncEvent Is Nothing Then
            Me._syncEvent = New ManualResetEventSlim(False)
        Else
            Me._syncEvent.Reset()
        End If

        ' Later lookups by indexer rely on each enabled destination having an entry from here; Add
        ' throws if the same destination appears twice.
        For Each fileSystem In Me.Settings.EnabledFileSystems
            ' Set wait period so it must do full sync first
            Me._waitUntil.Add(fileSystem, Nothing)
        Next

        ' Every sync group is given the database and initialised with this provider before the
        ' loop uses them.
        For Each syncGroup In Me.Settings.MediaSyncItems
            syncGroup.MyriadDatabase = BackupAppContext.Current.BackupEngine.MyriadDatabase
            syncGroup.Initialise(Me)
        Next

        Me._deletedMedia = New MediaSyncDeletedMedia(BackupAppContext.Current.BackupEngine.MyriadDatabase)

        ' The folder must exist before the startup cleanup, which passes a zero span here and a
        ' one-day span after each full sync.
        IO.Directory.CreateDirectory(Me.Settings.TempFolder)
        Me.CleanupTempFiles(TimeSpan.Zero)

        Do While Me.Status = SyncProviderStatusEnum.Started

            Me.CheckingInProgress = False

            Me.StatusText = My.Resources.GeneralResources.MonitoringText

            Try
                ' Do not wait longer than...
                If Me._syncEvent.Wait(5000, Me._mainCancelTokenSource.Token) Then
                    Me._syncEvent.Reset()
                End If
            Catch ex As OperationCanceledException
                ' Cancellation of the main token during the wait is the normal way the loop is
                ' stopped.
                Exit Do
            End Try

            Me.CheckingInProgress = True

            ' Example: with a 30-second poll interval and a pass at 12:00:40, the mark becomes
            ' 12:00:30, so the next poll happens after 12:01:00.
            If Me._lastDeletedMediaReadUtc + Me._localDeletionPollInterval < Date.UtcNow Then

                ' Check if a playback entity is pending deletion
                Me._lastDeletedMediaReadUtc = Date.UtcNow.AddSeconds(-10)

                ' The same mark is both the new poll time and the value passed to the read.
                Dim deletedInfo = Await Me.ReadLocalDeletedMediaAsync(True, Me._lastDeletedMediaReadUtc)

                For Each deleted In deletedInfo
                    ' Reuses the pending change for this media id if one is queued, so a deletion
                    ' updates an existing entry instead of adding a second one.
                    Dim mediaFile = (From c In Me._Changes Where c.Key = deleted.MediaId).Select(Function(v) v.Value).FirstOrDefault
                    If mediaFile Is Nothing Then
                        mediaFile = New MediaTransportFile(deleted.MediaId)
                        Me._Changes.TryAdd(deleted.MediaId, mediaFile)
                    End If
                    mediaFile.LocalDeletedUtc = deleted.DeletedDateUtc
                    mediaFile.LocalExists = False
                    ' Example: with DeleteDelaySeconds of 300, an item deleted 60 seconds ago is
                    ' recent, so its delete is held until now plus 300 seconds; an item deleted
                    ' 400 seconds ago gets no delay from this block.
                    If deleted.DeletedDateUtc > Date.UtcNow.AddSeconds(-Me.Settings.DeleteDelaySeconds) Then

                        ' An existing delay is kept, so repeated polls don't push the deletion
                        ' time further out.
                        If mediaFile.DelayUntilUtc Is Nothing Then
                            ' This will mean a delete will not be triggered until the specified time has elapsed.
                            mediaFile.DelayUntilUtc = Date.UtcNow.AddSeconds(Me.Settings.DeleteDelaySeconds)
                            Me.AddToLog(String.Format(My.Resources.BackupResources.MediaItemQueuedForDeletionAfterValueText, deleted.MediaId.ToInvariantString, mediaFile.DelayUntilUtc.Value.ToLocalTime), True)
                        End If

                    End If
                    mediaFile.State = SyncDbRowStateEnum.None
                Next

            End If

            If Me.Status <> SyncProviderStatusEnum.Started Then
                Exit Do
            End If

            ' Example: with FullCheckHours of 6 and the last full sync at 02:00 UTC, a full sync
            ' is scheduled again on the first pass after 08:00.
            If Not Me._isFullSync AndAlso Me._lastFullSyncUtc + TimeSpan.FromHours(Me.Settings.FullCheckHours) < Date.UtcNow Then
                Me._isFullSync = True
            End If

            Dim doTransferDBFiles As Boolean = False

            ' Database backups move on their own timer of TransferDBBackupsMins, independent of
            ' file changes.
            If Me.Settings.TransferDBBackups AndAlso Me._lastTransferDBBackupsUtc + TimeSpan.FromMinutes(Me.Settings.TransferDBBackupsMins) < Date.UtcNow Then
                doTransferDBFiles = True
            End If

            ' Destinations are only opened or verified when some work is due, so idle passes make
            ' no connections.
            If Me._isFullSync OrElse Me._Changes.Any OrElse doTransferDBFiles Then

                ' ============================================================================================
                ' EXPRESS WAIT STEP
                ' ============================================================================================
                ' This is a quick way to check if we even have to do anything.
                ' ============================================================================================
                For Each fs In Me.Settings.EnabledFileSystems

                    Dim expressTimeoutUtc = Me._waitUntil(fs)
                    ' A destination in its retry wait, or one whose sign-in is already in
                    ' progress, is left alone this pass.
                    If expressTimeoutUtc > Date.UtcNow OrElse fs.IsSigningIn Then
                        Continue For
                    End If

                    If Not fs.IsOpen Then

                        DebugCode.Append2(DebugMode.Notice, $"Opening {fs.Settings.InfoText}")

                        Try
                            Await fs.OpenAsync(fs.Settings, BackupAppContext.Current.BackupEngine.Settings)
                            ' A successful open clears the retry wait.
                            Me._waitUntil(fs) = Nothing
                        Catch ex As MsalException

                            ' MSAL and Dropbox authentication failures are marked IsAuth in the
                            ' notification cache; other open failures are not.
                            fs.LastOperationDescription = String.Format(My.Resources.BackupResources.NowCredentialCheckFailedText, Now)
                            Me.AddToLog(String.Format(My.Resources.BackupResources.ErrorConnectingToDestinationText, fs.Name, fs.Settings.InfoText, ex.Message), True)

                            Me._waitUntil(fs) = Date.UtcNow.AddSeconds(30)

                            Dim notifyError = New NotificationCache.ErrorInfo
                            notifyError.Exception = ex
                            notifyError.DateTimeUtc = Date.UtcNow
                            notifyError.FileSystem = fs
                            notifyError.IsAuth = True
                            Me._NotifyCache.AddError(notifyError)

                        Catch ex As AuthException

                            Me.AddToLog(String.Format(My.Resources.BackupResources.ErrorConnectingToDestinationText, fs.Name, fs.Settings.InfoText, ex.Message), True)

                            DebugCode.AppendException2(ex)

                            Me._waitUntil(fs) = Date.UtcNow.AddSeconds(30)

                            Dim notifyError = New NotificationCache.ErrorInfo
                            notifyError.Exception = ex
                            notifyError.DateTimeUtc = Date.UtcNow
                            notifyError.FileSystem = fs
                            notifyError.IsAuth = True
                            Me._NotifyCache.AddError(notifyError)

                        Catch ex As Exception

                            Me.AddToLog(String.Format(My.Resources.BackupResources.ErrorConnectingToDestinationText, fs.Name, fs.Settings.InfoText, ex.Message), True)

                            DebugCode.AppendException2(ex)

                            Me._waitUntil(fs) = Date.UtcNow.AddSeconds(30)

                            Dim notifyError = New NotificationCache.ErrorInfo
                            notifyError.Exception = ex
                            notifyError.DateTimeUtc = Date.UtcNow
                            notifyError.FileSystem = fs
                            Me._NotifyCache.AddError(notifyError)

                        End Try

                    End If

                    ' Only an interactive session prompts for sign-in; the prompt runs on the UI
                    ' thread and this pass moves on.
                    If Not fs.Settings.IsAuthenticated AndAlso Environment.UserInteractive AndAlso Not fs.IsSigningIn Then

                        Me.AskForAuthenticationOnUi(fs)

                        Continue For

                    End If

                    ' A destination that could not be opened keeps its retry wait until the next pass.
                    If Not fs.IsOpen Then Continue For

                    ' Destinations that don't keep a connection are connected here and
                    ' disconnected after the pass; a connect failure is only recorded in the
                    ' destination's description.
                    If Not fs.KeepConnected Then
                        Try
                            Await fs.ConnectAsync()
                        Catch ex As Exception
                            fs.LastOperationDescription = $"{Now}: {ex.Message}"
                        End Try
                    Else
                        DebugCode.Append2(DebugMode.Notice, $"Verifying access to {fs.Settings.InfoText}")
                        Try
                            ' Kept connections are checked each pass instead of being reopened.
                            Await fs.VerifyAccessAsync()
                            Me._waitUntil(fs) = Nothing
                        Catch ex As MsalException
                            fs.LastOperationDescription = String.Format(My.Resources.BackupResources.NowCredentialCheckFailedText, Now)
                            Me._waitUntil(fs) = Date.UtcNow.AddSeconds(30)

                            Dim notifyError = New NotificationCache.ErrorInfo
                            notifyError.Exception = ex
                            notifyError.DateTimeUtc = Date.UtcNow
                            notifyError.FileSystem = fs
                            notifyError.IsAuth = True
                            Me._NotifyCache.AddError(notifyError)

                            ' A verify failure abandons the whole pass, skipping the sync, the
                            ' database transfer, the disconnects and the notification step until
                            ' the next signal or timeout.
                            Continue Do

                        Catch ex As AuthException
                            fs.LastOperationDescription = $"{Now}: {ex.Message}"
                            Me.AddToLog(String.Format(My.Resources.BackupResources.ErrorConnectingToDestinationText, fs.Name, fs.Settings.InfoText, ex.Message), True)

                            DebugCode.AppendException2(ex)

                            Me._waitUntil(fs) = Date.UtcNow.AddSeconds(10)

                            Dim notifyError = New NotificationCache.ErrorInfo
                            notifyError.Exception = ex
                            notifyError.DateTimeUtc = Date.UtcNow
                            notifyError.FileSystem = fs
                            notifyError.IsAuth = True
                            Me._NotifyCache.AddError(notifyError)

                            Continue Do

                        Catch ex As Exception
                            fs.LastOperationDescription = $"{Now}: {ex.Message}"
                            Me.AddToLog(String.Format(My.Resources.BackupResources.ErrorConnectingToDestinationText, fs.Name, fs.Settings.InfoText, ex.Message), True)

                            DebugCode.AppendException2(ex)

                            Me._waitUntil(fs) = Date.UtcNow.AddSeconds(10)

                            Dim notifyError = New NotificationCache.ErrorInfo
                            notifyError.Exception = ex
                            notifyError.DateTimeUtc = Date.UtcNow
                            notifyError.FileSystem = fs
                            Me._NotifyCache.AddError(notifyError)

                            Continue Do

                        End Try
                    End If

                Next

            End If

            ' A full compare takes precedence over incremental changes in the same pass.
            If Me._isFullSync Then

                Await Me.RunFullCompareBackupAsync

            ElseIf Me._Changes.Any Then

                Await Me.SyncFilesAsync

            End If

            If doTransferDBFiles Then
                ' Only destinations accepted by IsFileSystemSuitableForDBBackup receive database
                ' backups.
                Await Me.BackupDatabaseBackupsAsync(Me.Settings.EnabledFileSystems.Where(AddressOf Me.IsFileSystemSuitableForDBBackup).ToList)
                Me._lastTransferDBBackupsUtc = Date.UtcNow
            End If

            ' The full-sync time is recorded after the work finishes, so the next full check is
            ' measured from completion.
            If Me._isFullSync Then
                Me._lastFullSyncUtc = Date.UtcNow
                Me._isFullSync = False
                Me.CleanupTempFiles(TimeSpan.FromDays(1))
            End If

            ' Destinations still in a retry wait keep their state; the rest that don't keep a
            ' connection are disconnected.
            For Each fs In Me.Settings.EnabledFileSystems

                Dim expressTimeoutUtc = Me._waitUntil(fs)
                If expressTimeoutUtc > Date.UtcNow Then
                    Continue For
                End If

                If fs.Settings.IsAuthenticated AndAlso Not fs.KeepConnected Then
                    Await fs.DisconnectAsync
                End If

            Next

            ' Trigger errors
            Dim errorInfos = Me._NotifyCache.GetNextNotificationParams(TimeSpan.FromMinutes(15))

            ' Nothing back from the cache means no notification is due yet under the
            ' fifteen-minute span.
            If errorInfos IsNot Nothing Then

                For Each errorInfo In errorInfos
                    BackupAppContext.Current.BackupEngine.MyriadDatabase.NotificationManager.TriggerNotificationAsync(errorInfo.NotifyType, Nothing, errorInfo.Params)
                Next

                ' Clearing after sending stops the same errors from being reported again.
                Me._NotifyCache.ClearErrorsAndSetLastNotificationDate()

            End If

        Loop

    End Function

    ' Kept apart from SyncTask so that the loop runs where WPF's dispatcher is missing (the tests run under Mono).
    Private Sub AskForAuthenticationOnUi(fs As FileSystem)
                        ' InvokeAsync queues the prompt on the UI dispatcher and returns at once,
                        ' so the sync loop never waits for the user.
                        BackupAppContext.Current.Dispatcher.InvokeAsync(
                            Async Function()
                                If Not Await fs.AskForAuthentication(Me) Then
                                    Me.AddToLog($"{fs.Name} Error: Do not have current authentication to access this store and the user did not want to authenticate at this point.", True)
                                    ' A declined sign-in holds the destination off for fifteen
                                    ' minutes; this write to _waitUntil happens on the dispatcher
                                    ' thread, not the loop's.
                                    Me._waitUntil(fs) = Date.UtcNow.AddMinutes(15)
                                End If
                            End Function)
    End Sub

#End Region


End Class

End Namespace
