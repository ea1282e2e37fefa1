' Holds the objects a playout backup tool runs on: the database, the sync provider that does the
' backup work, the settings and a shared log, and it raises change notifications for data binding
' when any of them changes. StartupAsync and ShutdownAsync switch the provider on and off, and a
' private running flag keeps repeat calls from doing the work twice. Startup also loads a list of
' backup filenames to ignore from the registry. BackupProvider must be assigned before either call
' can change its enabled state.
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadMediaEngineCore6
Imports GaldeLio.MyriadSyncCore6
Imports System.ComponentModel
Namespace MyriadPlayoutBackup6
Public Class BackupEngine
    Implements System.ComponentModel.INotifyPropertyChanged
    '------------- BINDING PROPERTY NOTIFICATION -------------
    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raises PropertyChanged with the given name; each property setter below passes its own name.
    ''' </summary>
    Protected Friend Sub NotifyPropertyChanged(propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

    '------------- ENGINE CONFIGURATION-------------
    Public Sub New(enableHistory As Boolean)
        ' The log is always created, but the log view model exists only when history is on, so
        ' SharedLoggingViewModel stays Nothing otherwise.
        EnableRecentHistory = enableHistory
        _SharedLogging = New AppLog
        If enableHistory Then
            SharedLoggingViewModel = New AppLogViewModel(SharedLogging)
        End If
    End Sub
    ''' <summary>
    ''' Stays Nothing until ReadRegHacks runs during the first successful StartupAsync.
    ''' </summary>
    Public ReadOnly Property IgnoreSqlBackupFilenames As String()
    Public ReadOnly EnableRecentHistory As Boolean
    Private Sub ReadRegHacks()
        ' The last argument is the value used when nothing is stored, so an unset value leads to
        ' the empty-array branch.
        Dim ignoreNames As String = CalriDex.ReadString(CalriDex.HiveConstants.HKEY_LOCAL_MACHINE, "SOFTWARE\WOW6432Node\GaldeLio\Profiles\(Shared)\Myriad v6\PlayoutBackup", "IgnoreSqlBackupNames", "")
        If ignoreNames > "" Then
            ' Pipe-separated names are split in order; for example, "a.bak|b.bak" becomes
            ' {"a.bak", "b.bak"}.
            Me._IgnoreSqlBackupFilenames = Split(ignoreNames, "|").ToArray
        Else
            Me._IgnoreSqlBackupFilenames = New String() {}
        End If

    End Sub

    Private _MyriadDatabase As MyriadDatabase
    Public Property MyriadDatabase As MyriadDatabase
        Get
            Return _MyriadDatabase
        End Get
        Set(value As MyriadDatabase)
            ' Each setter notifies only on a real change, but it always notifies when the current
            ' field is Nothing, even if the new value is also Nothing.
            If _MyriadDatabase Is Nothing OrElse Not _MyriadDatabase.Equals(value) Then
                _MyriadDatabase = value
                NotifyPropertyChanged("MyriadDatabase")
            End If
        End Set
    End Property
    Private _BackupProvider As PlayoutBackupSyncProvider
    Public Property BackupProvider As PlayoutBackupSyncProvider
        Get
            Return _BackupProvider
        End Get
        Set(value As PlayoutBackupSyncProvider)
            If _BackupProvider Is Nothing OrElse Not _BackupProvider.Equals(value) Then
                _BackupProvider = value
                NotifyPropertyChanged("BackupProvider")
            End If
        End Set
    End Property
    Private _settings As New PlayoutBackupSettings
    Public Property Settings As PlayoutBackupSettings
        Get
            Return _settings
        End Get
        Set(value As PlayoutBackupSettings)
            If _settings Is Nothing OrElse Not _settings.Equals(value) Then
                _settings = value
                NotifyPropertyChanged("Settings")
            End If
        End Set
    End Property

    Private _SharedLogging As AppLog
    Public ReadOnly Property SharedLogging As AppLog
        Get
            Return _SharedLogging
        End Get
    End Property

    Private _SharedLoggingViewModel As AppLogViewModel
    Public Property SharedLoggingViewModel As AppLogViewModel
        Get
            Return _SharedLoggingViewModel
        End Get
        Set(value As AppLogViewModel)
            If _SharedLoggingViewModel Is Nothing OrElse Not _SharedLoggingViewModel.Equals(value) Then
                _SharedLoggingViewModel = value
                NotifyPropertyChanged("SharedLoggingViewModel")
            End If
        End Set
    End Property

    Private _WebAppHost As IDisposable
    '------------- ENGINE STARTUP/SHUTDOWN -------------
    Private _isRunning As Boolean
    Public Async Function StartupAsync(Optional ByVal force As Boolean = False) As Task
        ' Nothing in this method awaits real work, so it completes synchronously.
        Await Task.CompletedTask
        ' When the engine is already running, settings are not read again, and only a forced call
        ' re-enables the provider.
        If _isRunning Then
            If force Then
                BackupProvider.IsEnabled = True
            End If
        Else
            ' With no settings, nothing starts and the running flag stays False, so a later call
            ' can try again.
            If Settings IsNot Nothing Then
                DebugCode.EnterMethod2(DebugMode.Verbose, "", "StartupAsync", "D:\Developer\Repos\MyriadPlayout6\Tools\MyriadPlayoutBackup6\Settings\BackupEngine.vb", 115)

                ReadRegHacks()
                ' Without force, the provider is enabled only if the settings ask for auto-start.
                ' The engine still counts as running either way.
                If force OrElse Settings.AutoStart Then
                    BackupProvider.IsEnabled = True
                End If

                _isRunning = True
                DebugCode.ExitMethod2(DebugMode.Verbose, "", "StartupAsync", "D:\Developer\Repos\MyriadPlayout6\Tools\MyriadPlayoutBackup6\Settings\BackupEngine.vb", 125)
            End If
        End If
    End Function
    Public Async Function ShutdownAsync() As Task
        If _isRunning Then
            DebugCode.EnterMethod2(DebugMode.Verbose, "", "ShutdownAsync", "D:\Developer\Repos\MyriadPlayout6\Tools\MyriadPlayoutBackup6\Settings\BackupEngine.vb", 135)

            ' Clearing the flag lets the next StartupAsync re-read the ignore list and check
            ' AutoStart again.
            _isRunning = False

            BackupProvider.IsEnabled = False
            Await Task.CompletedTask

            DebugCode.ExitMethod2(DebugMode.Verbose, "", "ShutdownAsync", "D:\Developer\Repos\MyriadPlayout6\Tools\MyriadPlayoutBackup6\Settings\BackupEngine.vb", 147)
        End If
    End Function
End Class
End Namespace
