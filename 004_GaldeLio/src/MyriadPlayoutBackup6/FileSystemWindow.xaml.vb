' Edits one backup destination in a dialog, letting the user choose a disk folder, Dropbox,
' OneDrive or an FTP server. The window keeps one file system instance per type. Changing
' FileSystemType swaps the bound FileSystem to that type's instance, so values entered for each
' type survive switching back and forth while the dialog is open. The Dropbox and OneDrive
' auth-state properties drive the CanExecute checks of the sign-in and revoke commands. OK
' validates the chosen destination, shuts down all four instances and, when the destination is
' enabled, opens it and verifies access before closing with DialogResult True.
Imports System.ComponentModel
Imports System.Net.Http
Imports System.Windows
Imports Microsoft.Identity.Client
Imports Microsoft.Identity.Client.Extensions.Msal
Imports Prism.Commands
Imports GaldeLio.Common6.UI
Imports GaldeLio.Common6
Imports GaldeLio.Localisation
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.UI
Imports GaldeLio.MyriadPlayoutCore6
Imports GaldeLio.MyriadSyncCore6
Imports Telerik.Windows.Controls

Namespace MyriadPlayoutBackup6
''' <summary>
''' Serves as its own binding source through INotifyPropertyChanged, so the XAML binds to the
''' properties and commands declared here.
''' </summary>
Public Class FileSystemWindow
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' The given file system is stored in its matching per-type property, and every other type gets
    ''' a fresh default instance, so that any type picked later has settings to bind to.
    ''' </summary>
    Public Sub New(fileSystem As FileSystem, fileSystemTypes As List(Of FileSystem.FileSystemTypeEnum), backupSettings As PlayoutBackupSettings, isNew As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _settings = backupSettings
        _isNew = isNew

        Me.FileSystemTypes = fileSystemTypes

        ' DirectCast requires the runtime class to match the reported FileSystemType; a mismatch
        ' throws InvalidCastException here.
        Select Case fileSystem.FileSystemType
            Case FileSystem.FileSystemTypeEnum.DiskDrive
                Me.DiskFileSystem = DirectCast(fileSystem, DiskFileSystem)
            Case FileSystem.FileSystemTypeEnum.Dropbox
                Me.DropboxFileSystem = DirectCast(fileSystem, DropboxBackupAppFileSystem)
            Case FileSystem.FileSystemTypeEnum.OneDrive
                Me.OneDriveFileSystem = DirectCast(fileSystem, OneDriveAppFileSystem)
            Case FileSystem.FileSystemTypeEnum.FTP
                Me.FTPFileSystem = DirectCast(fileSystem, FTPFileSystem)
                Dim ftpSettings As FTPFileSystemSettings = fileSystem.Settings
                ' The WPF PasswordBox.Password property cannot be data-bound, so the stored FTP
                ' password is copied in by hand here and copied back in OkButton_Click.
                PasswordBox.Password = ftpSettings.Password
        End Select

        ' Each block below runs only for types that the passed file system did not fill above.
        If (Me.DiskFileSystem Is Nothing) Then
            Me.DiskFileSystem = New DiskFileSystem
            Me.DiskFileSystem.Settings = New DiskFileSystemSettings
        End If

        If (Me.DropboxFileSystem Is Nothing) Then
            Dim settings As DropboxBackupAppFileSystemSettings = New DropboxBackupAppFileSystemSettings
            settings.AppName = "Myriad Playout Backup"
            settings.AppKey = "YOUR_DROPBOX_APP_KEY"
            settings.AppSecret = "YOUR_DROPBOX_APP_SECRET"

            Me.DropboxFileSystem = New DropboxBackupAppFileSystem(settings)
        End If

        If (Me.OneDriveFileSystem Is Nothing) Then
            Dim settings As OneDriveAppFileSystemSettings = New OneDriveAppFileSystemSettings
            settings.AppID = "YOUR_ONEDRIVE_APP_ID"
            settings.MyriadProfileName = BackupAppContext.Current.ProfileName
            Me.OneDriveFileSystem = New OneDriveAppFileSystem(settings, Nothing, False)
            Me.OneDriveFileSystem.Settings = settings
        End If

        If (Me.FTPFileSystem Is Nothing) Then
            Dim settings As FTPFileSystemSettings = New FTPFileSystemSettings
            settings.MyriadProfileName = BackupAppContext.Current.ProfileName
            Me.FTPFileSystem = New FTPFileSystem(settings)
            Me.FTPFileSystem.Settings = settings
        End If

        ' This is assigned last so that all four per-type properties already exist when the
        ' FileSystemType setter, triggered from here, looks up the instance for the type.
        Me.FileSystem = fileSystem

    End Sub

#Region " PropertyChanged "

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Friend Sub NotifyPropertyChanged(propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

#End Region

#Region " Fields "
    ''' <summary>
    ''' Holds the existing destinations, which OkButton_Click searches for duplicates of the type
    ''' being added.
    ''' </summary>
    Private _settings As PlayoutBackupSettings
    ''' <summary>
    ''' True when the dialog adds a destination rather than editing one; only then is the
    ''' duplicate-type rule enforced.
    ''' </summary>
    Private _isNew As Boolean

#End Region

#Region " Properties "

    Private _FileSystem As FileSystem
    ''' <summary>
    ''' Holds the destination the dialog currently edits and returns. It is always one of the four
    ''' per-type instances once the constructor finishes.
    ''' </summary>
    Public Property FileSystem As FileSystem
        Get
            Return Me._FileSystem
        End Get
        Set(ByVal value As FileSystem)
            If ((Me._FileSystem Is Nothing) OrElse (Me._FileSystem.Equals(value) = False)) Then
                Me._FileSystem = value
                ' Setting FileSystemType can assign FileSystem again from inside that setter; the
                ' re-entry stops at the Equals check because the per-type instance is the value
                ' just stored.
                If Me._FileSystem IsNot Nothing Then Me.FileSystemType = Me._FileSystem.FileSystemType
                Me.NotifyPropertyChanged("FileSystem")
            End If
        End Set
    End Property

    Private _DropboxFileSystem As DropboxBackupAppFileSystem
    Public Property DropboxFileSystem As DropboxBackupAppFileSystem
        Get
            Return Me._DropboxFileSystem
        End Get
        Set(value As DropboxBackupAppFileSystem)
            If (Me._DropboxFileSystem Is Nothing) OrElse (Me._DropboxFileSystem.Equals(value) = False) Then
                Me._DropboxFileSystem = value
                Me.NotifyPropertyChanged("DropboxFileSystem")
            End If
        End Set
    End Property

    Private _OneDriveFileSystem As OneDriveAppFileSystem
    Public Property OneDriveFileSystem As OneDriveAppFileSystem
        Get
            Return Me._OneDriveFileSystem
        End Get
        Set(value As OneDriveAppFileSystem)
            If (Me._OneDriveFileSystem Is Nothing) OrElse (Me._OneDriveFileSystem.Equals(value) = False) Then
                Me._OneDriveFileSystem = value
                Me.NotifyPropertyChanged("OneDriveFileSystem")
            End If
        End Set
    End Property

    Private _DiskFileSystem As DiskFileSystem
    Public Property DiskFileSystem As DiskFileSystem
        Get
            Return Me._DiskFileSystem
        End Get
        Set(value As DiskFileSystem)
            If (Me._DiskFileSystem Is Nothing) OrElse (Me._DiskFileSystem.Equals(value) = False) Then
                Me._DiskFileSystem = value
                Me.NotifyPropertyChanged("DiskFileSystem")
            End If
        End Set
    End Property

    Private _FTPFileSystem As FTPFileSystem
    Public Property FTPFileSystem As FTPFileSystem
        Get
            Return Me._FTPFileSystem
        End Get
        Set(value As FTPFileSystem)
            If (Me._FTPFileSystem Is Nothing) OrElse (Me._FTPFileSystem.Equals(value) = False) Then
                Me._FTPFileSystem = value
                Me.NotifyPropertyChanged("FTPFileSystem")
            End If
        End Set
    End Property
    Private _FileSystemType As FileSystem.FileSystemTypeEnum
    ''' <summary>
    ''' The enum field starts at its default value, so if the passed file system has that same type,
    ''' the setter does nothing during construction.
    ''' </summary>
    Public Property FileSystemType As FileSystem.FileSystemTypeEnum
        Get
            Return Me._FileSystemType
        End Get
        Set(ByVal value As FileSystem.FileSystemTypeEnum)
            If (Me._FileSystemType.Equals(value) = False) Then
                Me._FileSystemType = value

                ' Switching type points FileSystem at the kept instance for that type instead of
                ' creating a new one, so earlier edits to it are kept.
                Select Case Me._FileSystemType
                    Case FileSystem.FileSystemTypeEnum.DiskDrive
                        Me.FileSystem = Me.DiskFileSystem
                    Case FileSystem.FileSystemTypeEnum.Dropbox
                        Me.FileSystem = Me.DropboxFileSystem
                    Case FileSystem.FileSystemTypeEnum.OneDrive
                        Me.FileSystem = Me.OneDriveFileSystem
                    Case FileSystem.FileSystemTypeEnum.FTP
                        Me.FileSystem = Me.FTPFileSystem
                End Select


                Me.NotifyPropertyChanged("FileSystemType")
                ' The auth commands test FileSystemType, so their enabled state must be refreshed
                ' whenever the type changes.
                RaiseAllDelegateCommandCanExecutes(Me)
            End If
        End Set
    End Property

    Private _FileSystemTypes As List(Of FileSystem.FileSystemTypeEnum)
    Public Property FileSystemTypes As List(Of FileSystem.FileSystemTypeEnum)
        Get
            Return Me._FileSystemTypes
        End Get
        Set(value As List(Of FileSystem.FileSystemTypeEnum))
            If (Me._FileSystemTypes Is Nothing) OrElse (Me._FileSystemTypes.Equals(value) = False) Then
                Me._FileSystemTypes = value
                Me.NotifyPropertyChanged("FileSystemTypes")
            End If
        End Set
    End Property

#End Region

#Region " BrowseFolderCommand "

    Private _BrowseFolderCommand As New DelegateCommand(AddressOf BrowseFolder)

    Public ReadOnly Property BrowseFolderCommand As DelegateCommand
        Get
            Return Me._BrowseFolderCommand
        End Get
    End Property

    ''' <summary>
    ''' Runs only when a disk destination is selected, because FileSystem is read as a
    ''' DiskFileSystem.
    ''' </summary>
    Private Sub BrowseFolder()

        Dim fs As DiskFileSystem = Me.FileSystem

        ' If the disk file system has no settings yet, it gets defaults for the current profile
        ' with no path, marked as authenticated because a local folder needs no sign-in.
        If fs.Settings Is Nothing Then
            Dim settings As New DiskFileSystemSettings
            settings.MyriadProfileName = BackupAppContext.Current.ProfileName
            settings.Path = Nothing
            settings.IsAuthenticated = True
            fs.Settings = settings
        End If

        Dim fileSystemSettings As DiskFileSystemSettings = fs.GetSettings()
        Dim bindingPath As String = fileSystemSettings.Path

        Dim path As String = BrowseForFolder.ShowDialog(Me, My.Resources.GeneralResources.SelectFolderText, bindingPath)

        ' The string comparison is true for any non-empty result, so a cancelled dialog returning
        ' Nothing or an empty string leaves the stored path unchanged.
        If path > "" Then
            fileSystemSettings.Path = path
        End If

    End Sub

    Function IsValidHostOrIP(input As String) As Boolean
        ' Regular expression for matching an IP address
        Dim ipRegex As String = "^(25[0-5]|2[0-4][0-9]|1[0-9]{2}|[1-9]?[0-9])\.(25[0-5]|2[0-4][0-9]|1[0-9]{2}|[1-9]?[0-9])\.(25[0-5]|2[0-4][0-9]|1[0-9]{2}|[1-9]?[0-9])\.(25[0-5]|2[0-4][0-9]|1[0-9]{2}|[1-9]?[0-9])$"

        ' Regular expression for matching a hostname
        Dim hostnameRegex As String = "^(?:[a-zA-Z0-9-]+\.)+[a-zA-Z]{2,}$"

        ' Check if input matches IP address format
        If System.Text.RegularExpressions.Regex.IsMatch(input, ipRegex) Then
            Return True
        End If

        ' Check if input matches hostname format
        If System.Text.RegularExpressions.Regex.IsMatch(input, hostnameRegex) Then
            Return True
        End If

        ' If neither IP address nor hostname matches the input format, return false
        Return False
    End Function

#End Region

#Region " AuthenticateDropboxCommand "

    ''' <summary>
    ''' The lambda starts the async sign-in without awaiting it, and AuthenticateWithDropboxAsync
    ''' handles its own errors.
    ''' </summary>
    Private _AuthenticateDropboxCommand As New DelegateCommand(Sub() AuthenticateWithDropboxAsync(), AddressOf CanAuthenticateWithDropbox)

    Public ReadOnly Property AuthenticateDropboxCommand As DelegateCommand
        Get
            Return Me._AuthenticateDropboxCommand
        End Get
    End Property

    Private _DropboxAuthState As AuthStateEnum = AuthStateEnum.Idle

    ''' <summary>
    ''' While this is not Idle, both Dropbox commands report that they cannot run. Each change
    ''' re-raises CanExecute so the buttons update during sign-in or revoke.
    ''' </summary>
    Public Property DropboxAuthState As AuthStateEnum
        Get
            Return Me._DropboxAuthState
        End Get
        Set(value As AuthStateEnum)
            If (Me._DropboxAuthState.Equals(value) = False) Then
                Me._DropboxAuthState = value
                Me.NotifyPropertyChanged(NameOf(Me.DropboxAuthState))
                RaiseAllDelegateCommandCanExecutes(Me)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Short-circuiting means Settings is only read once the Dropbox type is selected. Sign-in is
    ''' offered only when not yet authenticated and no auth operation is running.
    ''' </summary>
    Private Function CanAuthenticateWithDropbox() As Boolean
        Return (Me.FileSystemType = FileSystem.FileSystemTypeEnum.Dropbox) AndAlso (Me.FileSystem.Settings.IsAuthenticated = False) AndAlso (Me.DropboxAuthState = AuthStateEnum.Idle)
    End Function

#End Region

#Region " ClearDropboxAuthenticationCommand "

    Private _ClearDropboxAuthenticationCommand As New DelegateCommand(AddressOf ClearDropboxAuthentication, AddressOf CanClearDropboxAuthentication)

    Public ReadOnly Property ClearDropboxAuthenticationCommand As DelegateCommand
        Get
            Return Me._ClearDropboxAuthenticationCommand
        End Get
    End Property

    ''' <summary>
    ''' This is the reverse of CanAuthenticateWithDropbox: revoke is offered only for an
    ''' authenticated Dropbox destination with no operation running.
    ''' </summary>
    Private Function CanClearDropboxAuthentication() As Boolean
        Return (Me.FileSystemType = FileSystem.FileSystemTypeEnum.Dropbox) AndAlso (Me.FileSystem.Settings.IsAuthenticated) AndAlso (Me.DropboxAuthState = AuthStateEnum.Idle)
    End Function

#End Region

#Region " AuthenticateOneDriveCommand "

    Private _AuthenticateOneDriveCommand As New DelegateCommand(Sub() AuthenticateWithOneDriveAsync(), AddressOf CanAuthenticateWithOneDrive)

    Public ReadOnly Property AuthenticateOneDriveCommand As DelegateCommand
        Get
            Return Me._AuthenticateOneDriveCommand
        End Get
    End Property

    Private _OneDriveAuthState As AuthStateEnum = AuthStateEnum.Idle

    Public Property OneDriveAuthState As AuthStateEnum
        Get
            Return Me._OneDriveAuthState
        End Get
        Set(value As AuthStateEnum)
            If (Me._OneDriveAuthState.Equals(value) = False) Then
                Me._OneDriveAuthState = value
                Me.NotifyPropertyChanged(NameOf(Me.OneDriveAuthState))
                RaiseAllDelegateCommandCanExecutes(Me)
            End If
        End Set
    End Property

    ''' <summary>
    ''' When OneDrive has no settings object yet, sign-in is allowed. For any other type the
    ''' function reaches its end and returns the Boolean default, False.
    ''' </summary>
    Private Function CanAuthenticateWithOneDrive() As Boolean
        If (Me.FileSystemType = FileSystem.FileSystemTypeEnum.OneDrive) Then
            If (Me.FileSystem?.Settings Is Nothing) Then Return True
            Return (Me.FileSystem.Settings.IsAuthenticated = False) AndAlso (Me.OneDriveAuthState = AuthStateEnum.Idle)
        End If
    End Function

#End Region

#Region " ClearOneDriveAuthenticationCommand "

    Private _ClearOneDriveAuthenticationCommand As New DelegateCommand(AddressOf ClearOneDriveAuthentication, AddressOf CanClearOneDriveAuthentication)

    Public ReadOnly Property ClearOneDriveAuthenticationCommand As DelegateCommand
        Get
            Return Me._ClearOneDriveAuthenticationCommand
        End Get
    End Property

    ''' <summary>
    ''' Without settings there is nothing to revoke, so this returns False, and it also returns
    ''' False by default for non-OneDrive types.
    ''' </summary>
    Private Function CanClearOneDriveAuthentication() As Boolean
        If (Me.FileSystemType = FileSystem.FileSystemTypeEnum.OneDrive) Then
            If (Me.FileSystem?.Settings Is Nothing) Then Return False
            Return (Me.FileSystem.Settings.IsAuthenticated) AndAlso (Me.OneDriveAuthState = AuthStateEnum.Idle)
        End If
    End Function

#End Region

#Region " Window Handling "

    ''' <summary>
    ''' The window handle exists only from this point on, which is why the dark-theme background
    ''' hook is attached here and not in the constructor.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        If TelerikMethods.Current.IsDarkTheme Then BackgroundColourManager.HookWindowForBackground(Me)
    End Sub


    ''' <summary>
    ''' Validation failures show a warning or report an error and leave DialogResult unset, so the
    ''' dialog stays open for correction.
    ''' </summary>
    Private Async Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click

        Dim isTypeAllowed As Boolean = True
        If _isNew = True Then
            ' Other destinations of the same type are searched for, excluding the one being
            ' edited. If one exists and the type is Dropbox or OneDrive, the add is refused; disk
            ' and FTP destinations may repeat. For example, adding a second OneDrive destination
            ' when one already exists shows the warning at the end.
            Dim found As FileSystem = _settings.FileSystems.Where(Function(f) f IsNot Me.FileSystem AndAlso f.FileSystemType = Me.FileSystem.FileSystemType).FirstOrDefault
            If found IsNot Nothing AndAlso
                (found.FileSystemType = FileSystem.FileSystemTypeEnum.Dropbox OrElse found.FileSystemType = FileSystem.FileSystemTypeEnum.OneDrive) Then
                isTypeAllowed = False
            End If

        End If

        If isTypeAllowed Then

            If Me.FileSystemType = FileSystem.FileSystemTypeEnum.FTP Then
                Dim ftpSettings As FTPFileSystemSettings = Me.FileSystem.Settings
                ' The host is checked before the Uri is built, as an empty host can't make one, and a
                ' host the Uri can't take gets the same warning.
                Dim ftpUri As Uri = Nothing
                ' A blank host is rejected first, and a host that cannot form an absolute Uri
                ' after the protocol's description prefix gets the same warning.
                If String.IsNullOrWhiteSpace(ftpSettings.Host) OrElse Not Uri.TryCreate($"{EnumFunctions.EnumDescription(ftpSettings.FtpProtocol)}{ftpSettings.Host}", UriKind.Absolute, ftpUri) Then
                    MessageBox.Show(My.Resources.BackupResources.MustSpecifyTheFTPServerToBackupToText, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)
                    Exit Sub
                End If
                ' A port written into the host is rejected separately, because a value such as
                ' "host:21" can still parse as a Uri.
                If ftpSettings.Host.Contains(":") Then
                    MessageBox.Show(My.Resources.GeneralResources.FTPServerPathCannotContainPortNumberText, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)
                    Exit Sub
                End If
                ' The typed password is copied back into the settings before saving, because the
                ' PasswordBox is not bound.
                ftpSettings.Password = PasswordBox.Password
            End If

            ' All four instances are shut down, including the unused ones that the dialog created.
            ' The chosen one is reopened below only if it is enabled.
            Await Me.OneDriveFileSystem.ShutdownAsync()
            Await Me.DropboxFileSystem.ShutdownAsync()
            Await Me.DiskFileSystem.ShutdownAsync()
            Await Me.FTPFileSystem.ShutdownAsync()

            Try

                ' A disabled destination is accepted without opening or checking it.
                If Me.FileSystem.Settings.IsEnabled Then

                    ' Cloud destinations must be signed in before they are saved. The exception
                    ' thrown here is caught below, and its message is shown through ReportError.
                    If (Me.FileSystemType = FileSystem.FileSystemTypeEnum.OneDrive OrElse Me.FileSystemType = FileSystem.FileSystemTypeEnum.Dropbox) Then
                        If (Me.FileSystem.Settings.IsAuthenticated = False) Then
                            Throw New Exception(My.Resources.BackupResources.MustLoginToAuthenticateBackupDestinationErrorText)
                        End If
                    End If

                    If Me.FileSystem.IsOpen = False Then
                        Await Me.FileSystem.OpenAsync(Me.FileSystem.Settings, BackupAppContext.Current.BackupEngine.Settings)
                    End If

                    ' Access is checked even when the file system was already open, so a
                    ' destination that opens but cannot be used is still refused.
                    Await Me.FileSystem.VerifyAccessAsync

                End If

                ' This is reached only when every check passes or the destination is disabled, and
                ' setting it closes the dialog with a successful result.
                Me.DialogResult = True

            Catch ex As Exception
                ReportError(My.Resources.BackupResources.SavingTheBackupDestinationErrorText, ex, False)
            End Try

        Else

            MessageBox.Show(String.Format(My.Resources.BackupResources.CannotAddAnotherBackupDestinationOfTypeErrorText, Me.FileSystem.FileSystemType), GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)

        End If

    End Sub

    ''' <summary>
    ''' Shuts down every per-type instance, since the constructor or the Loaded handler may have
    ''' opened some of them, and then closes the dialog with a False result.
    ''' </summary>
    Private Async Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click

        Await Me.DiskFileSystem.ShutdownAsync()
        Await Me.DropboxFileSystem.ShutdownAsync()
        Await Me.OneDriveFileSystem.ShutdownAsync()
        Await Me.FTPFileSystem.ShutdownAsync()

        Me.DialogResult = False
    End Sub

#End Region

#Region " Authentication - Dropbox "

    ''' <summary>
    ''' This is run only through AuthenticateDropboxCommand, whose CanExecute requires the Dropbox
    ''' type, so FileSystem here is the Dropbox instance. Setting the state to Authenticating
    ''' disables both Dropbox commands until the Finally block sets it back to Idle.
    ''' </summary>
    Private Async Function AuthenticateWithDropboxAsync() As Task

        Me.DropboxAuthState = AuthStateEnum.Authenticating

        Try

            ' The browser sign-in writes its result into the shared Settings object. On success
            ' the file system is opened with those settings so it can be used right away.
            Dim loginSucceeded As Boolean = Await New MyriadSyncCore6.Ui.DropboxAuthenticatorUi().AuthenticateWithDefaultBrowserAsync(Me, Me.FileSystem.Settings)

            If loginSucceeded Then
                Await Me.FileSystem.OpenAsync(Me.FileSystem.Settings, BackupAppContext.Current.BackupEngine.Settings)

            End If

        Catch ex As Exception
            ReportError(My.Resources.InternetResources.AuthenticatingWithDropboxErrorText, ex, False)
        Finally
            Me.DropboxAuthState = AuthStateEnum.Idle
        End Try

    End Function

#End Region

#Region " RevokeAuthenication - Dropbox "

    ''' <summary>
    ''' This is an Async Sub so it can serve directly as a DelegateCommand action. Errors are
    ''' reported inside, and the state always returns to Idle.
    ''' </summary>
    Private Async Sub ClearDropboxAuthentication()

        Me.DropboxAuthState = AuthStateEnum.Revoking

        Try
            Await Me.DropboxFileSystem.RevokeTokenAsync()

        Catch ex As Exception
            ReportError(My.Resources.BackupResources.RevokingDropboxCredentialsErrorText, ex, False)
        Finally
            Me.DropboxAuthState = AuthStateEnum.Idle

        End Try

    End Sub

#End Region

#Region " Authentication "

    ''' <summary>
    ''' Sign-in has two stages: a silent attempt using any token already held, then an interactive
    ''' sign-in in the browser. The auth state stays Authenticating across both stages.
    ''' </summary>
    Private Async Function AuthenticateWithOneDriveAsync() As Task

        Await Task.CompletedTask
        MessageBox.Show(My.Resources.BackupResources.ABrowserWillNowOpenAtTheOneDriveSignInPageOnceSignInIsCompleteReturnToThisApplicationText, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Information)

        Me.OneDriveAuthState = AuthStateEnum.Authenticating

        ' Failures in the silent stage are only logged, so control always goes on to the
        ' interactive sign-in below.
        Try
            Await Me.OneDriveFileSystem.OpenAsync(Me.OneDriveFileSystem.Settings, BackupAppContext.Current.BackupEngine.Settings)
            Await Me.OneDriveFileSystem.RefreshTokenAsync(True)
        Catch ex As Exception
            AppendException2(ex)
        End Try


        Try

            ' The window handle is passed so the sign-in prompt is owned by this dialog.
            ' MsalClientException errors with any other HResult fall through to the general
            ' handler.
            Await Me.OneDriveFileSystem.SignInAsync(New Windows.Interop.WindowInteropHelper(Me).Handle)

        Catch ex As MsalClientException When ex.HResult = &H80131500
            'User did not login - ignore and reset UI.

        Catch ex As MsalCachePersistenceException

            ' Sign-in succeeded but the token cache could not be saved. The user is told to
            ' resolve the cause and sign in again, because a new session would not find the token.
            AppendException2(ex)
            Dim prefix As String = My.Resources.BackupResources.AuthenticatedButCouldNotBeSavedToTheMyriadPlayoutBackupSettingsErrorColonText
            Dim suffix As String = My.Resources.BackupResources.ResolveThisErrorAndSignInAgainText
            ' The message is the prefix, the MSAL error text and the suffix, separated by blank
            ' lines.
            Dim errorMsg As String = $"{prefix}:{vbLf}{vbLf}{ex.Message}{vbLf}{vbLf}{suffix}"
            MessageBox.Show(errorMsg, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)

        Catch ex As Exception
            ReportError(My.Resources.BackupResources.AuthenticatingWithOneDriveErrorText, ex, False)
            AppendException2(ex)
        Finally
            Me.OneDriveAuthState = AuthStateEnum.Idle

        End Try

    End Function

#End Region

#Region " ClearAuthentication "

    ''' <summary>
    ''' Mirrors ClearDropboxAuthentication for OneDrive: the Revoking state disables both OneDrive
    ''' commands until the Finally block sets it back to Idle.
    ''' </summary>
    Private Async Sub ClearOneDriveAuthentication()

        Me.OneDriveAuthState = AuthStateEnum.Revoking

        Try
            Await Me.OneDriveFileSystem.RevokeTokenAsync
        Catch ex As Exception
            ReportError(My.Resources.BackupResources.AuthenticatingWithOneDriveErrorText, ex, False)
        Finally
            Me.OneDriveAuthState = AuthStateEnum.Idle
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Opens the edited destination on load so that its authentication status is current before the
    ''' commands are evaluated.
    ''' </summary>
    Private Async Sub FileSystemWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        SetFrameworkElementCulture(Me)
        RemoveWindowControlBoxes(Me)

        ' A failure to connect is reported but does not close the window, so the user can still
        ' change settings or sign in again.
        If Me.FileSystem IsNot Nothing AndAlso Me.FileSystem.IsOpen = False Then
            Try
                Await Me.FileSystem.OpenAsync(Me.FileSystem.Settings, BackupAppContext.Current.BackupEngine.Settings)
            Catch ex As Exception
                ReportError(String.Format(My.Resources.GeneralResources.ConnectingToValueErrorText, Me.FileSystem.Name), ex, False)
            End Try
        End If

        ' Both auth states start as Idle, so these assignments normally change nothing and raise
        ' no notifications; the explicit refresh below is what updates the commands.
        Select Case Me.FileSystemType
            Case FileSystem.FileSystemTypeEnum.Dropbox
                Me.DropboxAuthState = AuthStateEnum.Idle
            Case FileSystem.FileSystemTypeEnum.OneDrive
                Me.OneDriveAuthState = AuthStateEnum.Idle
            Case FileSystem.FileSystemTypeEnum.DiskDrive
            Case FileSystem.FileSystemTypeEnum.FTP
        End Select

        ' Refreshes every command's CanExecute after opening, since opening may have changed
        ' Settings.IsAuthenticated without raising any notification that the commands watch.
        RaiseAllDelegateCommandCanExecutes(Me)

    End Sub

End Class
End Namespace
