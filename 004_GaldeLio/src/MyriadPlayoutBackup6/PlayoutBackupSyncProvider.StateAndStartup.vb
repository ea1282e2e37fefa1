' Holds the provider's observable state and its startup sequence. Each setter raises a change
' notification only when the value really changes, and IsEnabled also acts as a start and stop
' switch. StartAsync moves Status from Stopped through Starting to Started, attaches the shared
' log to the provider and to each configured file system, and prepares the change dictionary and
' notification cache. It then launches the long-running SyncTask. ShouldTry gates work on a file
' system, and Dispose releases the sync event.
Imports GaldeLio.Common6
Imports GaldeLio.Common6.Media
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.EntityModel
Imports GaldeLio.MyriadDatabaseCore6.SharedSettings
Imports GaldeLio.MyriadMediaEngineCore6
Imports GaldeLio.MyriadPlayoutCore6
Imports GaldeLio.MyriadSyncCore6
Imports System.ComponentModel
Imports Telerik.Windows.Controls

Namespace MyriadPlayoutBackup6
Partial Public Class PlayoutBackupSyncProvider
    Implements IDisposable
    Implements IMediaSyncGroupCallback
    Implements IFileSystemOperationCallback
    Implements INotifyPropertyChanged

    Public Property IsEnabled As Boolean
        Get
            Return _IsEnabled
        End Get
        Set(value As Boolean)
            If Not _IsEnabled.Equals(value) Then
                ' The field is stored before starting or stopping, so a start that runs StartAsync
                ' finds the flag already True.
                _IsEnabled = value
                ' Only starts from Stopped and only stops from Started; in any other status,
                ' such as Starting, just the flag changes.
                If _IsEnabled AndAlso Status = SyncProviderStatusEnum.Stopped Then
                    'start if non running
                    StartAsync().Await
                ElseIf Not _IsEnabled AndAlso Status = SyncProviderStatusEnum.Started Then
                    'Stop if currently running
                    ShutdownAsync().Await
                End If

                ' Raised only after the start or stop call has returned, so listeners see the new
                ' flag once the provider has acted on it.
                NotifyPropertyChanged("IsEnabled")
            End If
        End Set
    End Property

    Public ReadOnly Property ProviderType As SyncProvidersEnum Implements IMediaSyncGroupCallback.ProviderType
        Get
            Return SyncProvidersEnum.TransportMedia
        End Get
    End Property

    Public Property CanUserSync As Boolean
        Get
            Return _CanUserSync
        End Get
        Protected Set(value As Boolean)
            If Not _CanUserSync.Equals(value) Then
                _CanUserSync = value
                NotifyPropertyChanged("CanUserSync")
            End If
        End Set
    End Property

    Public Overridable Property LastSyncedMediaId As Integer?
        Get
            Return _LastSyncedMediaId
        End Get
        Protected Set(value As Integer?)
            If Not _LastSyncedMediaId.Equals(value) Then
                _LastSyncedMediaId = value
                NotifyPropertyChanged("LastSyncedMediaId")
            End If
        End Set
    End Property
    Public Property LastSyncedItemDateUtc As DateTime?
        Get
            Return _LastSyncedItemDateUtc
        End Get
        Protected Set(value As DateTime?)
            If Not _LastSyncedItemDateUtc.Equals(value) Then
                _LastSyncedItemDateUtc = value
                NotifyPropertyChanged("LastSyncedItemDateUtc")
                ' Both derived properties read the UTC value, so they must be re-announced
                ' whenever it changes.
                NotifyPropertyChanged("LastSyncedItemDateLocal")
                NotifyPropertyChanged("HasLastSyncedDate")
            End If
        End Set
    End Property

    Public ReadOnly Property HasLastSyncedDate As Boolean
        Get
            Return _LastSyncedItemDateUtc.HasValue
        End Get
    End Property

    Public ReadOnly Property LastSyncedItemDateLocal As String
        Get

            If Me.LastSyncedItemDateUtc.HasValue Then
                ' Converted with the machine's time zone and formatted with the current culture;
                ' with no value, the empty string below is returned.
                Return Me.LastSyncedItemDateUtc.Value.ToLocalTime.ToString
            Else
                Return ""
            End If
        End Get
    End Property

    Public Property Logging As AppLog
        Get
            Return _Logging
        End Get
        Set
            ' If the field is still Nothing, any assignment stores the value and notifies, even
            ' when the value is also Nothing.
            If _Logging Is Nothing OrElse _Logging.Equals(Value) = False Then
                _Logging = Value
                NotifyPropertyChanged("Logging")
            End If
        End Set
    End Property

    Public Sub AddToLog(message As String, Optional addToUi As Boolean = True)
        ' The debug trace is written whether or not the message reaches the UI log.
        DebugCode.Append2(DebugMode.Sync, String.Format("{0}.AddToLog '{1}'", ProviderType, message))
        If addToUi Then

            Dim logItem As New AppLogItemStruct(AppLogItemStruct.SourceTypeEnum.Provider, "MediaSync", message)

            ' Logging is assigned in StartAsync, so calling this with addToUi before startup
            ' dereferences Nothing and throws.
            Me.Logging.Add(logItem)

        End If
    End Sub

#Region "IDisposable Support"

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                ' The null-conditional call tolerates an event that was never created, and
                ' clearing the field prevents reuse after disposal.
                _syncEvent?.Dispose()
                _syncEvent = Nothing
            End If

            ' Setting this flag makes every later Dispose call a no-op.
            disposedValue = True
        End If
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Private Function ShouldTry(fs As FileSystem) As Boolean
        ' All three conditions must hold. For example, with a wait time of 10:00:05 UTC and a
        ' current time of 10:00:00, this returns False until that moment has passed.
        Return Not fs.IsSigningIn AndAlso fs.IsOpen AndAlso _waitUntil(fs) <= DateTime.UtcNow
    End Function

    Public Async Function StartAsync() As Task Implements IMediaSyncGroupCallback.StartAsync
        ' No other await follows, so the whole body runs synchronously on the caller.
        Await Task.CompletedTask

        If Me.Status = SyncProviderStatusEnum.Stopped Then
            ' Starting during setup means a second call made before Started is set does nothing.
            Me.Status = SyncProviderStatusEnum.Starting

            ' The engine's shared log is reused here, and it must be set before the setup calls
            ' below use it.
            Me.Logging = BackupAppContext.Current.BackupEngine.SharedLogging

            'setup logging
            Dim logPath As String = BackupAppContext.Current.BackupEngine.MyriadDatabase.FileLocations.GetLogPath(FileLocationsClass.LogPathTypeEnum.GeneralLogging)
            Me.Logging.SetupLogging(logPath, AppLog.FileFlags.All)
            Me.Logging.Add(AppLogItemStruct.SourceTypeEnum.Provider, "", String.Format(Localisation.My.Resources.GeneralResources.LoadedProfileValueText, BackupAppContext.Current.ProfileName))


            'declare storage variables
            _Changes = New Concurrent.ConcurrentDictionary(Of Integer, MediaTransportFile)

            'setup stuff
            _localDeletionPollInterval = TimeSpan.FromSeconds(15)

            _NotifyCache = New NotificationCache
            ' Exceptions of these types, including Graph errors with HTTP 429 (too many requests),
            ' are registered with the cache as suppressed.
            _NotifyCache.SuppressExceptionType(GetType(Dropbox.Api.RateLimitException), Nothing)
            _NotifyCache.SuppressExceptionType(GetType(Dropbox.Api.ApiException(Of Dropbox.Api.Files.DeleteError.TooManyWriteOperations)), Nothing)
            _NotifyCache.AddPredicate(GetType(Microsoft.Graph.ServiceException), Function(ex As Microsoft.Graph.ServiceException) ex.ResponseStatusCode = 429)


            ' Started is set before the sync task is launched, so the task sees the provider as
            ' running.
            Me.Status = SyncProviderStatusEnum.Started

            ' The field is written directly, skipping the setter, so no nested start runs and no
            ' notification is raised.
            _IsEnabled = True


            For Each fs In Me.Settings.FileSystems
                ' Every file system writes to the same log as the provider.
                fs.AppLog = Me.Logging
            Next

            ' StartNew over an async method returns a task of a task; Unwrap yields one task that
            ' tracks the whole SyncTask run, and LongRunning hints that a dedicated thread should
            ' be used.
            _syncTask = Task.Factory.StartNew(AddressOf SyncTask, TaskCreationOptions.LongRunning).Unwrap()

        End If

    End Function

End Class
End Namespace
