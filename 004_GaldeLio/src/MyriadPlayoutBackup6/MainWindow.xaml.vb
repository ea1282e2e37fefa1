' Main window of a playout backup application, built around the BackupAppContext and BackupEngine
' it receives at construction. It exposes commands and menu handlers that edit settings, edit
' media backup, start or stop the engine, browse media and open a restore window, each refusing to
' act while the backup provider is running. A system tray icon shows status balloons, and the
' window hides to the tray when minimised if the engine settings ask for it. Closing is a
' two-stage sequence: Closing asks the user to confirm and sets a flag that blocks the tray's open
' command, then Closed disposes the tray icon, awaits engine shutdown and ends the application.
Imports GaldeLio.Common6.UI
Imports GaldeLio.Common6.UI.BackgroundColourManager
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.UI
Imports GaldeLio.MyriadSyncCore6
Imports GaldeLio.MyriadCore6
Imports GaldeLio.Localisation
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports Telerik.Windows.Controls
Imports System.Windows.Input
Imports Hardcodet.Wpf.TaskbarNotification
Imports Prism.Commands

Namespace MyriadPlayoutBackup6
Class MainWindow
Implements System.ComponentModel.INotifyPropertyChanged
Implements IToaster

Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


''' <summary>
''' The field initialiser runs before the constructor body, so the watcher is created for this
''' window before InitializeComponent, and the read-only field holds it for the window's lifetime.
''' </summary>
Private ReadOnly _WindowWatcher As Object = New Common6.Metrics.WindowWatcher(Me)



''' <summary>
''' Used by the BackupEngine setter and by Loaded so that bindings re-read values that were set
''' before the window was ready.
''' </summary>
Protected Friend Sub NotifyPropertyChanged(ByVal propName As String)
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
End Sub

''' <summary>
''' True while the pointer is over the history list; it suppresses auto-scrolling so new entries do
''' not move the list under the user.
''' </summary>
Private _mouseOverHistory As Boolean

Public Sub New(ByVal appContext As BackupAppContext)
    InitializeComponent()

    ' The window registers itself on the context before taking the engine, so code reading the
    ' context's main window sees this instance from here on.
    appContext.MainWindow = Me
    Me.Context = appContext
    Me.BackupEngine = appContext.BackupEngine
End Sub

Private _BackupEngine As BackupEngine
Public Property BackupEngine() As BackupEngine
    Get
        Return _BackupEngine
    End Get
    Set(ByVal value As BackupEngine)
        ' An unset field always takes the value and notifies; after that, only a value that is not
        ' Equal to the current one replaces it.
        If _BackupEngine Is Nothing OrElse _BackupEngine.Equals(value) = False Then
            _BackupEngine = value
            NotifyPropertyChanged("BackupEngine")
        End If
    End Set
End Property

Private _Context As BackupAppContext
Public Property Context() As BackupAppContext
    Get
        Return _Context
    End Get
    Set(ByVal value As BackupAppContext)
        ' No change notification is raised here, so bindings to Context do not refresh if it is
        ' replaced after loading.
        _Context = value
    End Set
End Property

Public ReadOnly Property WindowIcon As ImageSource
    Get
        ' TryFindResource returns Nothing when the key is missing, so the binding gets no icon
        ' rather than an exception.
        Return TryFindResource("MyriadPlayoutBackupIcon")
    End Get
End Property

Public ReadOnly Property WindowWhiteIcon As ImageSource
    Get
        Return TryFindResource("MyriadPlayoutBackupWhiteIcon")
    End Get
End Property

Public ReadOnly Property AppDescription As String
    Get
        Return My.Resources.BackupResources.OpenMyriadPlayoutBackupText
    End Get
End Property

Public ReadOnly Property WindowTitle As String
    Get
        ' Profile name and machine name are filled in; for example, profile "Studio" on machine
        ' "pc1" gives "(Profile Studio) [PC1]".
        Return String.Format("Myriad Backup v6 by GaldeLio (Profile {0}) [{1}]", BackupAppContext.Current.SharedSettings.ProfileName, My.Computer.Name.ToUpper)
    End Get
End Property

Public ReadOnly Property ApplicationSettingsVisibility As Visibility
    Get
        Return Visibility.Visible
    End Get
End Property

' Exit Command
Private _ExitCommand As New DelegateCommand(AddressOf ExitApplication)
Public ReadOnly Property ExitCommand As DelegateCommand
    Get
        Return _ExitCommand
    End Get
End Property

''' <summary>
''' Close raises Closing first, so the exit confirmation still applies and may cancel the exit.
''' </summary>
Private Sub ExitApplication()
    Close()
End Sub

' Open Command
Private _OpenSyncCommand As New DelegateCommand(AddressOf OpenSync)
Public ReadOnly Property OpenSyncCommand As DelegateCommand
    Get
        Return _OpenSyncCommand
    End Get
End Property

Private Sub OpenSync()
    ' The tray command is ignored once closing has begun, so the window is not shown again while
    ' the close confirmation is pending.
    If _isWindowClosing = False Then
        ' Show, ShowInTaskbar and WindowState Normal together undo the Hide performed in
        ' StateChanged when minimising to the tray.
        Show()
        ShowInTaskbar = True
        WindowState = WindowState.Normal
        Activate()
    End If
End Sub

Public ReadOnly Property SharedSettings As SharedSettings
    Get
        ' Read from the current context on each access, so it reflects a profile replaced in
        ' ShowApplicationSettings; no notification is raised, however.
        Return BackupAppContext.Current.SharedSettings
    End Get
End Property

Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    DebugCode.EnterMethod()

    ' Set language for window
    Language = Markup.XmlLanguage.GetLanguage(System.Threading.Thread.CurrentThread.CurrentCulture.Name)

    With BackupAppContext.Current
        ' The tray tooltip is set once at load, so a later profile change does not update it.
        SystemTrayIcon.ToolTipText = String.Format("{0} (Profile: {1})", .ApplicationInfo.ProductName, .SharedSettings.ProfileName)

        ' The handler is attached in Loaded rather than the constructor and is never removed.
        AddHandler DirectCast(HistoryListView.Items, System.Collections.Specialized.INotifyCollectionChanged).CollectionChanged, AddressOf HistoryListView_CollectionChanged

        ' Re-raised after loading so that bindings evaluated before the window was ready pick up
        ' current values.
        NotifyPropertyChanged("AppLog")
        NotifyPropertyChanged("BackupEngine")

    End With

    ' Called directly so that a window which is already minimised at load goes to the tray and
    ' shows the status balloon.
    MainWindow_StateChanged(Me, EventArgs.Empty)
    DebugCode.ExitMethod()
End Sub


Public Sub ShowBalloonTip(ByVal title As String, message As String, icon As BalloonIcon)
    SystemTrayIcon.ShowBalloonTip(title, message, icon)
End Sub


Private Sub HistoryListView_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
    ' Only Add actions scroll, and only to the first new item; a batch add scrolls to NewItems(0)
    ' alone.
    If e.Action = System.Collections.Specialized.NotifyCollectionChangedAction.Add AndAlso _mouseOverHistory = False Then HistoryListView.ScrollIntoView(e.NewItems(0))
End Sub

#Region " Application Settings "
Private _ApplicationSettingsCommand As New DelegateCommand(AddressOf ShowApplicationSettings)
Public ReadOnly Property ApplicationSettingsCommand As DelegateCommand
    Get
        Return _ApplicationSettingsCommand
    End Get
End Property

Private Async Sub ShowApplicationSettings()
    ' Settings can only be edited while the provider is disabled; otherwise the user is told to
    ' turn it off first.
    If BackupEngine.BackupProvider.IsEnabled Then
        MessageBox.Show(My.Resources.BackupResources.CannotEditBackupSettingsWhileRunningTurnOffMediaBackupFirstText, General.GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
    Else
        ' Fresh copies of both settings objects are loaded from the profile, so cancelling the
        ' dialog discards edits without touching the live settings.
        Dim newSharedSettings As New SharedSettings
        newSharedSettings.LoadProfile(BackupAppContext.Current.ProfileName, False, SharedSettings.LoadProfileReportingLevelFlags.ALL)

        Dim settings As New GaldeLio.MyriadSyncCore6.PlayoutBackupSettings
        Await settings.LoadProfileAsync(BackupAppContext.Current.ProfileName, BackupAppContext.Current.BackupEngine.MyriadDatabase, True, False)

        Dim window As New PlayoutBackupAppSettingsWindow(newSharedSettings, settings, BackupAppContext.Current.BackupEngine.MyriadDatabase)
        window.Owner = Me
        If window.ShowDialog Then
            ' Backup settings are saved before shared settings, and both are swapped into the
            ' context only after saving; the user is told a restart may be needed.
            Await (settings.SaveProfileAsync(False, True))
            newSharedSettings.SaveProfile()
            BackupAppContext.Current.BackupEngine.Settings = settings
            BackupAppContext.Current.SharedSettings = newSharedSettings
            MessageBox.Show(My.Resources.GeneralResources.YouMayNeedToRestartThisApplicationText, General.GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
        End If
    End If
End Sub

#End Region

Private _EditMediaBackupCommand As New DelegateCommand(AddressOf ExecuteEditMediaSync, AddressOf CanExecuteEditMediaSync)
Public ReadOnly Property EditMediaBackupCommand As DelegateCommand
    Get
        Return _EditMediaBackupCommand
    End Get
End Property

Private Function CanExecuteEditMediaSync() As Boolean
    ' Always True, so the command is never disabled; the running check happens when it executes.
    Return True
End Function

Private Async Sub ExecuteEditMediaSync()
    If BackupEngine.BackupProvider.IsEnabled Then
        MessageBox.Show(My.Resources.BackupResources.CannotEditMediaBackupWhileRunningTurnOffMediaBackupFirstText, General.GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
    Else
        DebugCode.EnterMethod()
        Dim engine As BackupEngine = BackupAppContext.Current.BackupEngine
        ' The started state is captured before shutdown, so the engine is restarted only if it was
        ' running when editing began.
        Dim wasRunning As Boolean = (engine.BackupProvider.Status = SyncProviderStatusEnum.Started)
        Await engine.ShutdownAsync

        ' Load up
        Dim settings As New GaldeLio.MyriadSyncCore6.PlayoutBackupSettings
        Await (settings.LoadProfileAsync(BackupAppContext.Current.SharedSettings.ProfileName, BackupAppContext.Current.BackupEngine.MyriadDatabase, True, True))

        Dim syncProviderType As SyncProvidersEnum = engine.BackupProvider.ProviderType
        Dim window As New BackupSettingsWindow
        window.Settings = settings
        window.Owner = Me
        ' Settings are applied to both the provider and the engine only when the dialog returns
        ' True; cancelling keeps the current objects.
        If window.ShowDialog Then
            engine.BackupProvider.Settings = settings
            engine.Settings = settings
        End If
        ' The restart happens whether the dialog was accepted or cancelled.
        If wasRunning Then Await BackupAppContext.Current.BackupEngine.StartupAsync(True)

        ' Settings may have changed, so the reseed command is told to re-query whether it can run.
        ReseedFromCloudCommand.RaiseCanExecuteChanged()
        DebugCode.ExitMethod()
    End If
End Sub

Private Async Sub StartAllSyncMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles StartAllSyncMenuItem.Click
    Await BackupAppContext.Current.BackupEngine.StartupAsync(True)
End Sub

Private Async Sub StopAllSyncMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles StopAllSyncMenuItem.Click
    Await BackupAppContext.Current.BackupEngine.ShutdownAsync()
End Sub


'' Restore Media
Private _ReseedFromCloudCommand As DelegateCommand
Public ReadOnly Property ReseedFromCloudCommand As DelegateCommand
    Get
        ' Created lazily on first access, so later calls to RaiseCanExecuteChanged reach the same
        ' instance.
        If _ReseedFromCloudCommand Is Nothing Then _ReseedFromCloudCommand = New DelegateCommand(AddressOf BackupRestore, AddressOf CanBackupRestore)
        Return _ReseedFromCloudCommand
    End Get
End Property

Private Function CanBackupRestore() As Boolean
    Return True
End Function

Private Sub BackupRestore()
    Dim showWarning = Sub(msg As String)
                         MessageBox.Show(msg, General.GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
                     End Sub


    ' The destination check comes before the status check, so with no destinations configured the
    ' user sees that warning even while the provider is running.
    If BackupAppContext.Current.BackupEngine.BackupProvider.Settings.FileSystems.Count = 0 Then
        showWarning(My.Resources.BackupResources.NoBackupDestinationsConfiguredText)
        Exit Sub
    End If
    ' Any status other than Stopped blocks the restore, not just Started.
    If BackupAppContext.Current.BackupEngine.BackupProvider.Status <> SyncProviderStatusEnum.Stopped Then
        MessageBox.Show(My.Resources.BackupResources.CannotRestoreMediaWhileRunningTurnOffMediaBackupFirstText, General.GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
        Exit Sub
    End If

    Dim restoreWindow As New MyriadPlayoutBackup6.RestoreMediaWindow(BackupAppContext.Current.BackupEngine.MyriadDatabase, BackupAppContext.Current.BackupEngine.BackupProvider)
    restoreWindow.Owner = Me
    restoreWindow.ShowDialog()
End Sub


Protected Overrides Sub OnSourceInitialized(e As System.EventArgs)
    MyBase.OnSourceInitialized(e)
    ' Hooked here because the window handle exists only once the source is initialised; a light
    ' theme leaves the background unhooked.
    If TelerikMethods.Current.IsDarkTheme Then BackgroundColourManager.HookWindowForBackground(Me)
End Sub

Public ReadOnly Property HasVersionHistory As Boolean

    Get
        Return True
    End Get

End Property

Private Sub MediaWallBrowserMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles MediaWallBrowserMenuItem.Click
    ' We want to find the last seeded item

    Dim contentId As Integer? = Nothing
    ' The last synced media id is used as the starting item when the engine and provider exist;
    ' otherwise 0 is passed.
    If BackupAppContext.Current.BackupEngine IsNot Nothing Then
        If BackupAppContext.Current.BackupEngine.BackupProvider IsNot Nothing Then
            contentId = BackupAppContext.Current.BackupEngine.BackupProvider.LastSyncedMediaId
        End If
    End If

    DbCoreUIShared.ShowSharedMediaBrowser(BackupAppContext.Current.BackupEngine.MyriadDatabase, 0, Nothing, Me, If(contentId.HasValue, contentId.Value, 0), CType(1, MediaContentTypesEnum))
End Sub

Private Sub AboutMenu_Click(sender As Object, e As RoutedEventArgs) Handles AboutMenu.Click
    Common6.UI.CreateStandardAppAboutWindow.DisplayCommand.Execute(Me)
End Sub

Private Sub FileExitMenu_Click(sender As Object, e As RoutedEventArgs) Handles FileExitMenu.Click
    Me.Close()
End Sub

Private _isWindowClosing As Boolean
Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    ' The flag is set before the prompt so the tray open command is ignored while the dialog is
    ' up; answering No cancels the close and clears it.
    _isWindowClosing = True
    ' The default button is No, so pressing Enter keeps the application running.
    If MessageBox.Show(String.Format(My.Resources.BackupResources.AreYouSureYouWantToCloseBackupNoBackingUpWillOccurPromptText, BackupAppContext.Current.ApplicationInfo.ProductName, vbLf), General.GetApplicationTitle, MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.No Then
        e.Cancel = True
        _isWindowClosing = False
    End If
End Sub


''' <summary>
''' Steps run in order: dispose the tray icon, await engine shutdown, then end the application, so
''' the engine is stopped before the application exits.
''' </summary>
Private Async Sub MainWindow_Closed(sender As Object, e As System.EventArgs) Handles Me.Closed
    ' Dispose of the system tray before the window window closes.
    ' Otherwise we may have an issue preventing a clean exit
    ' After the process exits, a 'ghos't' window may hover around
    ' in the system tray

    SystemTrayIcon?.Dispose

    Await BackupAppContext.Current.BackupEngine.ShutdownAsync
    System.Windows.Application.Current.Shutdown()
End Sub

#Region " Window State and system tray "
Private Sub MainWindow_StateChanged(sender As Object, e As EventArgs) Handles Me.StateChanged
    ' Minimising hides the window only when the engine settings ask for tray minimising; otherwise
    ' it stays on the taskbar as usual.
    If WindowState = Windows.WindowState.Minimized AndAlso BackupAppContext.Current.BackupEngine.Settings.MinimiseToSystemTray Then
        Hide()

        ' A missing provider counts as stopped, so the warning balloon is shown in that case as
        ' well.
        If BackupAppContext.Current.BackupEngine.BackupProvider Is Nothing OrElse BackupAppContext.Current.BackupEngine.BackupProvider.Status <> SyncProviderStatusEnum.Started Then
            ShowBalloonTip(String.Format(My.Resources.GeneralResources.ValueIsStoppedText, BackupAppContext.Current.ApplicationInfo.ProductName), My.Resources.BackupResources.NoMediaWillBeBackedUpText, BalloonIcon.Warning)
        Else
            ShowBalloonTip(My.Application.Info.ProductName, My.Resources.BackupResources.MyriadPlayoutBackupIsRunningInTheBackgroundText, BalloonIcon.Info)
        End If
    End If
End Sub
#End Region


''' <summary>
''' Together with MouseLeave, this keeps the flag read by HistoryListView_CollectionChanged in step
''' with the pointer.
''' </summary>
Private Sub HistoryListView_MouseEnter(sender As Object, e As MouseEventArgs) Handles HistoryListView.MouseEnter
    _mouseOverHistory = True
End Sub

Private Sub HistoryListView_MouseLeave(sender As Object, e As MouseEventArgs) Handles HistoryListView.MouseLeave
    _mouseOverHistory = False
End Sub

#Region " IToaster"
Public Sub HideToast() Implements IToaster.HideToast
    Me.SystemTrayIcon.HideBalloonTip()
End Sub

''' <summary>
''' Any open balloon is hidden and its close timer reset before the new one is shown; the balloon
''' heading is always the product name, with the title argument not shown.
''' </summary>
Public Sub ShowToast(title As String, text As String, icon As ToastIconTypeEnum) Implements IToaster.ShowToast
    Me.SystemTrayIcon.HideBalloonTip()
    Me.SystemTrayIcon.ResetBalloonCloseTimer()

    Me.SystemTrayIcon.ShowBalloonTip(My.Application.Info.ProductName, text, icon)
End Sub

#End Region


End Class
End Namespace
