' Code-behind for the server's main window, which is its own binding source through
' INotifyPropertyChanged and exposes DelegateCommand properties and menu handlers for remote
' connections, background tasks, settings dialogs, user login and a local tunnel service. State
' reaches the markup through a few change-notifying properties (RemoteEditEngine,
' SelectedInstance, CurrentUser, AnywhereServiceStatus), and setting RemoteEditEngine also
' triggers a tunnel service status check. Tunnel actions run the service's executable elevated,
' wait for it to exit, then refresh AnywhereServiceStatus through CheckAnywhereServiceStatus,
' which can also ping the running service in the background to read its build version. Closing is
' guarded by MainWindow_Closing, which refuses while tasks run and asks for confirmation, and
' MainWindow_Closed then disposes the tray icon and starts application shutdown unless an exit is
' already under way. Minimising can hide the window to the tray, and OpenRES brings it back.
Imports GaldeLio.MyriadCore6.Connections
Imports GaldeLio.Directory6.UI
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.MyriadTasks
Imports GaldeLio.Common6
Imports GaldeLio.Common6.Metrics
Imports Prism.Commands
Imports GaldeLio.Common6.UI
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls
Imports GaldeLio.MyriadRemote6.Core
Imports GaldeLio.MyriadPlayout6.Tools
Imports System.ServiceProcess

''' <summary>
''' Logic for showing and updating the main window
''' </summary>
Friend Class MainWindow
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Receives this window and records usage events such as update checks and tunnel service
    ''' actions.
    ''' </summary>
    Private ReadOnly _WindowWatcher As New WindowWatcher(Me)

    ''' <summary>
    ''' Command properties are created once with the window and bound from the markup. Each
    ''' CanExecute delegate given in this class returns True, and commands built without one are
    ''' always executable, so no command here is disabled by its own logic.
    ''' </summary>
    Public ReadOnly Property ExitCommand() As DelegateCommand = New DelegateCommand(AddressOf ExitApplication, AddressOf CanExitApplication)
    Public ReadOnly Property AddTaskCommand() As DelegateCommand = New DelegateCommand(AddressOf AddTask)
    Public ReadOnly Property CancelTaskCommand() As DelegateCommand(Of MyriadTaskBase) = New DelegateCommand(Of MyriadTaskBase)(AddressOf CancelTask)
    Public ReadOnly Property OpenResCommand() As DelegateCommand = New DelegateCommand(AddressOf OpenRES, AddressOf CanOpenRes)

    ''' <summary>
    ''' Doubles as cancel and remove. A task already in a final state (completed, cancelled or
    ''' failed) is removed from the engine's task manager, and any other task is asked to cancel.
    ''' Neither call is awaited, so the command returns at once. Pairs with AddTask, which turns off
    ''' auto-removal so finished tasks stay listed until this command clears them.
    ''' </summary>
    Private Sub CancelTask(task As MyriadTaskBase)

        Select Case task.Status

            Case MyriadTaskBase.TaskStatusEnum.Completed, MyriadTaskBase.TaskStatusEnum.Cancelled, MyriadTaskBase.TaskStatusEnum.Failed
                RemoteEditEngine.Current.TaskManager.RemoveTaskAsync(task.TaskGuid)

            Case Else
                task.CancelTaskAsync()

        End Select

    End Sub

    ''' <summary>
    ''' Creates a demonstration task that starts itself once prepared. The status handler is
    ''' attached before the task is added, so no status change is missed. Prepared triggers
    ''' StartTask, while Starting, Running and Cancelling are ignored. On any final status the
    ''' handler unhooks itself, which is why statusHandler is declared before the lambda that refers
    ''' to it. Preparation runs only if the task manager reports that adding succeeded.
    ''' </summary>
    Private Async Sub AddTask()
        Dim exampleTask As New ExampleMyriadTask()
        ' Auto-removal is off for every end state, so a finished task stays visible until the user
        ' clears it through CancelTask.
        exampleTask.AutoRemoveOnCancelled = False
        exampleTask.AutoRemoveOnCompletion = False
        exampleTask.AutoRemoveOnFailed = False

        Dim statusHandler As PropertyChangedEventHandler
        statusHandler = Sub(sender As MyriadTaskBase, e As PropertyChangedEventArgs)
                            If e.PropertyName = "Status" Then
                                Select Case sender.Status
                                    Case MyriadTaskBase.TaskStatusEnum.Starting, MyriadTaskBase.TaskStatusEnum.Running, MyriadTaskBase.TaskStatusEnum.Cancelling
                                        ' Still in progress

                                    Case MyriadTaskBase.TaskStatusEnum.Prepared
                                        exampleTask.StartTask()

                                    Case MyriadTaskBase.TaskStatusEnum.Completed, MyriadTaskBase.TaskStatusEnum.Cancelled, MyriadTaskBase.TaskStatusEnum.Failed
                                        RemoveHandler sender.PropertyChanged, statusHandler

                                End Select
                            End If
                        End Sub
        AddHandler exampleTask.PropertyChanged, statusHandler

        ' The start delay is ten seconds after now, read from the local clock and converted to UTC
        ' to match the parameter.
        Dim taskParams As New ExampleMyriadTask.ExampleTasksParams With {
            .DelayUntilUtc = Now.AddSeconds(10).ToUniversalTime()
        }

        If (Await RemoteEditEngine.Current.TaskManager.AddNewTaskAsync(exampleTask)).Result Then
            Await exampleTask.PrepareTaskAsync(taskParams, RemoteEditEngine.Current.TaskManager)
        End If
    End Sub

    Private Function CanExitApplication() As Boolean
        Return True
    End Function

    Private Sub ExitApplication()
        Me.Close()
    End Sub

    Private Function CanOpenRes() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Restores the window from the tray. Showing it alone is not enough, because
    ''' MainWindow_StateChanged hid it while minimised. It is also put back in the taskbar, set to
    ''' Normal and brought to the foreground.
    ''' </summary>
    Private Sub OpenRES()
        Me.Show()
        Me.ShowInTaskbar = True
        Me.WindowState = Windows.WindowState.Normal
        Me.Activate()
    End Sub


    Public ReadOnly Property DisconnectUserCommand() As DelegateCommand(Of RemoteConnection) = New DelegateCommand(Of RemoteConnection)(AddressOf DisconnectUserAsync)

    ''' <summary>
    ''' Passing Nothing does nothing. A connection without a service instance has nothing to
    ''' disconnect remotely, so it is removed from the engine without asking. Otherwise the user
    ''' must confirm before the service instance is told to disconnect. The prompt defaults to No,
    ''' and a missing user gives an empty login name in it.
    ''' </summary>
    Private Async Sub DisconnectUserAsync(connection As RemoteConnection)
        If connection Is Nothing Then Return

        If connection.ServiceInstance Is Nothing Then
            Await _RemoteEditEngine.RemoveConnectionAsync(connection)

        Else
            If MessageBox.Show(String.Format(My.Resources.RESStringResources.AreYouSureDisconnectUserPromptText, connection?.MyriadUser?.LoginName),
                               GetApplicationTitle(),
                               MessageBoxButton.YesNo,
                               MessageBoxImage.Question,
                               MessageBoxResult.No) = MessageBoxResult.Yes Then
                ' The null-conditional call does nothing if ServiceInstance has become Nothing
                ' while the prompt was open.
                connection.ServiceInstance?.Disconnect()
            End If
        End If
    End Sub

    ''' <summary>
    ''' These settings properties read the application-wide objects on every get. After an object is
    ''' replaced, raising PropertyChanged with the property name is enough for bindings to pick up
    ''' the new instance.
    ''' </summary>
    Public ReadOnly Property RvtSettings() As RESSettings
        Get
            Return My.Application.RemoteEditServerSettings
        End Get
    End Property

    Public ReadOnly Property SharedSettings() As SharedSettings
        Get
            Return My.Application.SharedSettings
        End Get
    End Property

    Public ReadOnly Property ToolsSharedSettings() As ToolsSharedSettings
        Get
            Return ToolsSharedSettings.Current
        End Get
    End Property

    Private _RemoteEditEngine As RemoteEditEngine
    ''' <summary>
    ''' Assigning a different engine raises PropertyChanged and re-checks the tunnel service status
    ''' with prompts allowed. While the field is still Nothing, every assignment counts as a change,
    ''' including assigning Nothing.
    ''' </summary>
    Public Property RemoteEditEngine() As RemoteEditEngine
        Get
            Return _RemoteEditEngine
        End Get
        Set(ByVal value As RemoteEditEngine)
            If _RemoteEditEngine Is Nothing OrElse Not _RemoteEditEngine.Equals(value) Then
                _RemoteEditEngine = value
                NotifyPropertyChanged("RemoteEditEngine")

                CheckAnywhereServiceStatus(False)
            End If
        End Set
    End Property

    ''' <summary>
    ''' This override runs once the window's native handle exists, which the background hook needs,
    ''' so the hook is installed here rather than in the constructor. It is only installed for the
    ''' dark theme.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        If TelerikMethods.Current.IsDarkTheme() Then
            Call BackgroundColourManager.HookWindowForBackground(Me)
        End If
    End Sub

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' propName must match the bound property's name exactly, because bindings find the property by
    ''' this string.
    ''' </summary>
    Protected Friend Sub NotifyPropertyChanged(ByVal propName As [String])
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

    ''' <summary>
    ''' One-time setup after the window loads. Unhandled exceptions are logged. The window language
    ''' follows the current thread culture, so bound dates and numbers use the user's culture
    ''' instead of WPF's default. The title is set, and HistoryListView_CollectionChanged is hooked
    ''' so new history entries scroll into view.
    ''' </summary>
    Private Sub MainWindow_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded

        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf AppDomainUnhandledException

        Call DebugCode.EnterMethod()

        Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Threading.Thread.CurrentThread.CurrentCulture.Name)

        With My.Application
            Dim title As String = .Info.Title

            ' Any profile other than Profile1, compared without regard to letter case, is added to
            ' the title. A profile named Studio gives "<title> (Profile: Studio)", while profile1
            ' leaves the title as it is. The tray tooltip always uses the plain title.
            If Not .SharedSettings.ProfileName.Equals("Profile1", System.StringComparison.CurrentCultureIgnoreCase) Then
                title &= String.Format(" (Profile: {0})", .SharedSettings.ProfileName)
            End If

            Me.Title = title

            SystemTrayIcon.ToolTipText = My.Application.Info.Title

            AddHandler HistoryListView.Items.CollectionChanged, AddressOf HistoryListView_CollectionChanged

            Call NotifyPropertyChanged("AppLog")
        End With

        ' False means the version history page opens only if the registry setting allows it. See
        ' DisplayVersionHistoryInformation.
        DisplayVersionHistoryInformation(False)

        ' Reported last, so the startup metric covers all of the work above.
        My.Application.AppMetrics.ApplicationStartupFinished()

        Call DebugCode.ExitMethod()

    End Sub

    ''' <summary>
    ''' Lets other code raise a tray notification without reaching into the tray icon control.
    ''' </summary>
    Public Sub ShowBalloonTip(ByVal title As String, ByVal message As String, ByVal icon As Hardcodet.Wpf.TaskbarNotification.BalloonIcon)
        SystemTrayIcon.ShowBalloonTip(title, message, icon)
    End Sub

    ''' <summary>
    ''' Captures unhandled exceptions and logs them to the app log
    ''' </summary>
    Private Sub AppDomainUnhandledException(sender As Object, e As UnhandledExceptionEventArgs)
        Dim ex As Exception

        ' Only logs the exception. Handling the AppDomain event does not stop the runtime from
        ' terminating the process afterwards.
        If e.ExceptionObject IsNot Nothing Then
            ex = e.ExceptionObject
            Call DebugCode.AppendException(DebugCode.DebugMode, ex)
        End If
    End Sub

    ''' <summary>
    ''' Only Add actions scroll, and only to the first added item, so when several items arrive at
    ''' once the rest may stay out of view. Removals and resets leave the scroll position unchanged.
    ''' </summary>
    Private Sub HistoryListView_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        If e.Action = NotifyCollectionChangedAction.Add Then
            HistoryListView.ScrollIntoView(e.NewItems(0))
        End If
    End Sub

    Private _SelectedInstance As RemoteConnection
    ''' <summary>
    ''' Same change test as RemoteEditEngine: while the field is Nothing, every assignment raises
    ''' PropertyChanged.
    ''' </summary>
    Public Property SelectedInstance() As RemoteConnection
        Get
            Return _SelectedInstance
        End Get
        Set(ByVal value As RemoteConnection)
            If _SelectedInstance Is Nothing OrElse Not _SelectedInstance.Equals(value) Then
                _SelectedInstance = value
                Call NotifyPropertyChanged("SelectedInstance")
            End If
        End Set
    End Property

    Private Sub FileExitMenu_Click(sender As Object, e As RoutedEventArgs) Handles FileExitMenu.Click
        Me.Close()
    End Sub


    Private Sub GroupsList_RowDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
        If TypeOf sender Is ListBoxItem Then
            If TypeOf DirectCast(sender, ListBoxItem).DataContext Is RemoteConnection Then
            End If
        End If
    End Sub

    Private Sub VersionHistoryMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles VersionHistoryMenuItem.Click

        ' True skips both the registry setting and the last-shown check, so the page always opens.
        DisplayVersionHistoryInformation(True)

    End Sub

    ''' <summary>
    ''' Opens the bundled version history HTML page in the default handler. When forceDisplay is
    ''' False, a machine-wide registry DWORD decides: No returns, AlwaysWhenUpdated opens only if
    ''' the file changed since it was last shown, Yes always opens, and any other value returns.
    ''' Afterwards the file's own write time is stored, not the current time, so later edits to the
    ''' file are measured against it. Every failure is swallowed.
    ''' </summary>
    Private Sub DisplayVersionHistoryInformation(forceDisplay As Boolean)
        Dim filePath As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "Docs", "MyriadSupportApplicationsVersionHistory.html")

        Try
            Dim lastFileModifyDate As Date = IO.File.GetLastWriteTimeUtc(filePath)

            If Not forceDisplay Then
                Select Case CalriDex.ReadDWord(CalriDex.HiveConstants.HKEY_LOCAL_MACHINE, "SOFTWARE\GaldeLio\Profiles\(Shared)\Myriad v6", "ShowVersionHistoryOnStartup", 1)

                    Case ShowAlwaysWhenChangedEnum.No
                        ' Don't do anything
                        Return

                    Case ShowAlwaysWhenChangedEnum.AlwaysWhenUpdated
                        ' The stored value is marked as UTC so it compares correctly with the
                        ' file's UTC write time. Within a two-second margin the file counts as
                        ' unchanged: a file written one second after the stored time stays closed,
                        ' and one written three seconds after opens.
                        Dim lastDisplayedModifyDate As Date = Date.SpecifyKind(My.Settings.LastVersionInformationDateUtc, System.DateTimeKind.Utc)

                        ' If the last modified date is not later than the last viewed date, we are done here
                        If lastFileModifyDate <= lastDisplayedModifyDate.AddSeconds(2) Then Return

                    Case ShowAlwaysWhenChangedEnum.Yes
                        ' Show always so just follow through

                    Case Else
                        Return

                End Select
            End If

            ' A failure to open the page is ignored and the date is still recorded. Under
            ' AlwaysWhenUpdated the page is then not retried until the file changes again.
            Try
                Process.Start(filePath)
            Catch ex As Exception
            End Try

            My.Settings.LastVersionInformationDateUtc = lastFileModifyDate
            My.Settings.Save()

        Catch ex As Exception
        End Try

    End Sub

    Public ReadOnly Property RemoteEditServerSettingsCommand() As DelegateCommand = New DelegateCommand(AddressOf ExecuteRemoteEditServerSettings, AddressOf CanExecuteRemoteEditServerSettings)
    Private Function CanExecuteRemoteEditServerSettings() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Edits are made on fresh copies of the three settings objects, loaded from the current
    ''' profile, so the live settings stay untouched if the dialog is cancelled. On OK, the edited
    ''' server settings object replaces the application's one and RvtSettings is re-announced. The
    ''' tools settings singleton is reloaded from the profile rather than copied from its temporary
    ''' object.
    ''' </summary>
    Private Sub ExecuteRemoteEditServerSettings()
        Dim tempDatabaseSettings As New SharedSettings
        tempDatabaseSettings.LoadProfile(My.Application.SharedSettings.ProfileName, False,
                                         SharedSettings.LoadProfileReportingLevelFlags.All)


        Dim tempRESSettings As New RESSettings
        tempRESSettings.LoadProfile(My.Application.SharedSettings.ProfileName, False)

        Dim tempToolsSharedSettings As New ToolsSharedSettings
        tempToolsSharedSettings.LoadProfile(My.Application.SharedSettings.ProfileName, False)

        Dim resSettings As New RESSettingsWindow(tempDatabaseSettings, tempRESSettings, tempToolsSharedSettings) With {
                .Owner = Me
            }

        ' ShowDialog returns a nullable Boolean, and only True counts as accepted. False or
        ' Nothing skip every update below.
        If resSettings.ShowDialog() Then
            MessageBox.Show(My.Resources.RemoteResources.MayNeedToRestartRESForFileLocationChangesToTakeEffectText,
                            GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Information)

            My.Application.RemoteEditServerSettings = tempRESSettings
            NotifyPropertyChanged("RvtSettings")

            ToolsSharedSettings.Current.LoadProfile(My.Application.SharedSettings.ProfileName, False)
        End If

    End Sub

    Public ReadOnly Property DisplayMyriadDatabaseSettingsCommand() As DelegateCommand = New DelegateCommand(AddressOf DisplayMyriadDatabaseSettings, AddressOf CanDisplayMyriadDatabaseSettings)
    Private Function CanDisplayMyriadDatabaseSettings() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' The per-station attributes flag is captured before the dialog so a change can be detected
    ''' afterwards. Only a change in that flag produces the restart notice. After a confirmed
    ''' dialog, RaiseAllDelegateCommandCanExecutes asks the window's commands to re-evaluate, so
    ''' bound controls reflect the new settings.
    ''' </summary>
    Private Async Sub DisplayMyriadDatabaseSettings()
        Dim database As MyriadDatabase = RemoteEditEngine.InternalMyriadDatabase

        With database
            Dim perStationAttributes As Boolean = .DatabaseSettings.Media.EnablePerStationAttributes

            If Await MyriadDatabaseCore6.UI.DbCoreUIShared.DisplayDatabaseSettingsAsync(database,
                                                                                       My.Application.DirectoryDatabase,
                                                                                       DirectCast(My.Application.DirectoryDatabase?.CurrentUser, MyriadUser),
                                                                                       True,
                                                                                       False) Then
                If perStationAttributes <> .DatabaseSettings.Media.EnablePerStationAttributes Then
                    MessageBox.Show(My.Resources.DatabaseResources.ChangeToCategorisationRestartPlayoutText,
                                    GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Information)
                End If

                RaiseAllDelegateCommandCanExecutes(Me)
            End If
        End With
    End Sub

    Public ReadOnly Property RemoteEditServerConfigToolCommand() As DelegateCommand = New DelegateCommand(AddressOf ExecuteRemoteEditServerConfigTool, AddressOf CanExecuteRemoteEditServerConfigTool)
    Private Function CanExecuteRemoteEditServerConfigTool() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Asks first, with Environment.NewLine filling the prompt's placeholder and No as the default.
    ''' The configuration tool runs only on Yes, and afterwards a restart reminder is always shown.
    ''' </summary>
    Private Sub ExecuteRemoteEditServerConfigTool()
        Dim res As MessageBoxResult = MessageBox.Show(String.Format(My.Resources.RemoteResources.ReRunPortConfigurationProcessMayNeedToRestartRESPromptText, Environment.NewLine),
                                                      GetApplicationTitle(),
                                                      MessageBoxButton.YesNo,
                                                      MessageBoxImage.Question,
                                                      MessageBoxResult.No)

        If res = MessageBoxResult.No Then Return

        My.Application.RunRESConfigTool()

        Call MessageBox.Show(My.Resources.RemoteResources.MayNeedToRestartRESBeforeUsersCanConnectText,
                        GetApplicationTitle(),
                        MessageBoxButton.OK,
                        MessageBoxImage.Information)

    End Sub

    ''' <summary>
    ''' Guards closing. Nothing is checked when the application is already exiting. Otherwise
    ''' closing is refused while any task is running. The user then confirms with a message that
    ''' depends on the connection count. Finally the task manager is shut down, and if that throws,
    ''' its message is shown and the window stays open. Each refusal sets e.Cancel, which WPF
    ''' honours after the handler returns.
    ''' </summary>
    Friend Sub MainWindow_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        If My.Application.ExitInProgress Then Return

        Dim runningTasks As Integer

        runningTasks = RemoteEditEngine.Current.TaskManager.GetRunningTasksCount()

        If runningTasks > 0 Then
            TopMostMessageBox.Show(
                        String.Format(My.Resources.RemoteResources.CannotCloseThereAreValueActiveTasksText, runningTasks),
                        GetApplicationTitle(),
                        MessageBoxButton.OK,
                        MessageBoxImage.Exclamation)

            e.Cancel = True
            Return
        End If

        Dim closeMessage As String = String.Format(My.Resources.GeneralResources.CloseApplicationPromptText, My.Application.Info.ProductName)

        ' The null-conditional counts give Nothing when there is no engine or connection list, and
        ' If treats that as False, so the generic prompt stays. One connection uses the singular
        ' text. With three, for example, the plural text receives 3.
        If RemoteEditEngine.Current?.ActiveConnections?.Count = 1 Then
            closeMessage = String.Format(My.Resources.RemoteResources.ThereIs1UserConnectedCloseAppPromptText,
                Environment.NewLine,
                My.Application.Info.ProductName)

        ElseIf RemoteEditEngine.Current?.ActiveConnections?.Count > 0 Then
            closeMessage = String.Format(My.Resources.RemoteResources.ThereAreValueUserConnectedCloseAppPromptText,
                Environment.NewLine,
                RemoteEditEngine.Current.ActiveConnections.Count,
                My.Application.Info.ProductName)
        End If

        ' With No as the default button, pressing Enter keeps the window open.
        Dim result As MessageBoxResult = TopMostMessageBox.Show(closeMessage,
                                                                GetApplicationTitle(),
                                                                MessageBoxButton.YesNo,
                                                                MessageBoxImage.Question,
                                                                MessageBoxResult.No)

        If result = MessageBoxResult.No Then
            e.Cancel = True
            Return
        End If

        If RemoteEditEngine.Current IsNot Nothing Then
            Try
                RemoteEditEngine.Current.TaskManager.Shutdown()
            Catch ex As Exception
                TopMostMessageBox.Show(ex.Message,
                        GetApplicationTitle(), MessageBoxButton.OK,
                        MessageBoxImage.Exclamation)

                e.Cancel = True
                Return
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Runs after the window has closed. The tray icon is disposed so it is removed from the
    ''' notification area. Application shutdown with exit code Ok starts only if no exit is already
    ''' in progress, so shutdown is not started a second time.
    ''' </summary>
    Private Async Sub MainWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        SystemTrayIcon?.Dispose()

        If Not My.Application.ExitInProgress Then
            Await My.Application.ShutdownApplicationAsync(Application.ExitCodesEnum.Ok, False)
        End If
    End Sub

    ''' <summary>
    ''' Minimising hides the window only when the server settings ask for tray minimising; OpenRES
    ''' reverses this. The balloon tip appears only while ShowTrayPopup is False. The flag is set
    ''' and saved before the balloon is shown, and a failed save is ignored, so in that case the
    ''' balloon can appear again on the next run.
    ''' </summary>
    Private Sub MainWindow_StateChanged(sender As Object, e As EventArgs) Handles Me.StateChanged
        If Me.WindowState = Windows.WindowState.Minimized AndAlso My.Application.RemoteEditServerSettings.MinimiseToTray Then
            Me.Hide()

            If Not My.Settings.ShowTrayPopup Then
                My.Settings.ShowTrayPopup = True
                Try
                    My.Settings.Save()
                Catch ex As Exception
                End Try

                ShowBalloonTip(
                    "Myriad Remote Edit Server",
                    My.Resources.RemoteResources.ServerIsRunningText,
                    Hardcodet.Wpf.TaskbarNotification.BalloonIcon.Info)
            End If
        End If
    End Sub


#Region "Tools menu"

    ''' <summary>
    ''' Opens the pre-seed audio tool as a modal child centred over this window. The engine's
    ''' internal database is handed to it before ShowDialog.
    ''' </summary>
    Private Sub PreseedAudioMenu_Click(sender As Object, e As RoutedEventArgs) Handles PreseedAudioMenu.Click

        Dim settingsWin As New PreSeedAudioWindow() With {
           .Owner = Me
        }

        CenterOverElement(settingsWin, Me)

        settingsWin.MyriadDatabase = RemoteEditEngine.InternalMyriadDatabase
        settingsWin.ShowDialog()

    End Sub

#End Region

#Region "About tab"

#Region "Update check"
    Public ReadOnly Property CheckForUpdatesCommand As New DelegateCommand(AddressOf CheckForUpdatesAsync)

    ''' <summary>
    ''' Records the request, then lets the update handler check as a user-requested check. If the
    ''' application has no update handler, nothing else happens.
    ''' </summary>
    Private Async Sub CheckForUpdatesAsync()
        _WindowWatcher.TrackEvent("CheckForUpdates")
        If My.Application?.SparkleHandler IsNot Nothing Then
            Await My.Application.SparkleHandler.CheckForUpdatesAtUserRequest(False)
        End If
    End Sub

#End Region

#End Region

#Region "Anywhere tunnel service"

    ''' <summary>
    ''' Windows version test based on Environment.OSVersion. Major 10 or higher passes, majors 6 to
    ''' 9 pass only with minor 2 or higher, and anything older fails. For example, 10.0 passes, 6.3
    ''' passes, 6.1 fails and 5.1 fails. Any exception while reading the version counts as
    ''' unsupported.
    ''' </summary>
    Public ReadOnly Property AnywhereTunnelOSIsSupported As Boolean
        Get
            Try
                Dim osInfo As OperatingSystem = Environment.OSVersion

                Select Case osInfo.Version.Major
                    Case >= 10
                        Return True

                    Case >= 6
                        If osInfo.Version.Minor >= 2 Then
                            Return True

                        Else
                            Return False
                        End If

                    Case Else
                        Return False

                End Select

            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    Public ReadOnly Property AnywhereTunnelAppAvailable As Boolean
        Get
            ' The application's own availability flag is read only after the OS check passes.
            If Not AnywhereTunnelOSIsSupported Then Return False

            Return My.Application.AnywhereTunnelAppAvailable
        End Get
    End Property

    ''' <summary>
    ''' Opens the cloud settings web page in the default handler, and ignores failures.
    ''' </summary>
    Private Sub BDotRAnywhereCloudSettingsMenuItem_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles BDotRAnywhereCloudSettingsMenuItem.Click
        Dim url As String = "https://vendor.example/anycloudsettings"

        Try
            Process.Start(url)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads the tunnel service's state through ServiceController and stores it in
    ''' AnywhereServiceStatus. When the service is running, a background task also pings its local
    ''' endpoint, parses the JSON reply, reads BUILD as a Version and stores it on the engine. Major
    ''' version 5 is logged as a warning with line breaks turned into spaces and, unless silentMode
    ''' is True, shown to the user. Version 6 needs nothing. The ping is not awaited, so the status
    ''' is set before the version is known.
    ''' </summary>
    Private Sub CheckAnywhereServiceStatus(silentMode As Boolean)
        Try
            Using service As New ServiceController("myriadanywhere")
                If service.Status = ServiceControllerStatus.Running Then
                    Task.Run(
                        Async Function()
                            Try
                                ' Any failure in the ping, the JSON parse or the version read is
                                ' swallowed, and the engine's stored version stays as it was.
                                Dim pingResponse As String = Await WebUtilitiesShared.SharedHttpClient.GetStringAsync("http://127.0.0.1:8880/_ping")

                                If pingResponse IsNot Nothing Then
                                    Dim jsonObj As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(pingResponse)
                                    Dim buildVersion As Version = Version.Parse(jsonObj("BUILD").ToString())

                                    RemoteEditEngine.Current.AnywhereServiceVersion = buildVersion

                                    Select Case buildVersion.Major
                                        Case 5
                                            Dim warnMsg As String = My.Resources.DatabaseResources.WarningYouAreCurrentlyRunningOlderV5ReleaseMyriadAnywhereTunnelServiceNeedToUpgradeText

                                            RemoteEditEngine.Current?.SharedLogging?.Add(MyriadMediaEngineCore6.AppLogItemStruct.SourceTypeEnum.System, "TunnelService", warnMsg.Replace(vbNewLine, " "))

                                            If Not silentMode Then
                                                MessageBox.Show(
                                                    warnMsg,
                                                    GetApplicationTitle(),
                                                    MessageBoxButton.OK,
                                                    MessageBoxImage.Warning)
                                            End If

                                        Case 6

                                    End Select


                                End If

                            Catch ex As Exception
                            End Try

                        End Function)
                End If

                ' Reading Status throws when the service does not exist, which sends control to
                ' the catch below.
                AnywhereServiceStatus = service.Status

            End Using

        Catch ex As Exception
            ' Nothing for this enum is its zero value, which matches none of the named
            ' ServiceControllerStatus states. Bindings can therefore tell this case apart from
            ' every real state, including Stopped.
            AnywhereServiceStatus = Nothing
        End Try

    End Sub

    Private _AnywhereServiceStatus As ServiceControllerStatus
    ''' <summary>
    ''' Compares enum values and raises PropertyChanged only on a real change. The field starts at
    ''' zero, the same value the error path in CheckAnywhereServiceStatus assigns.
    ''' </summary>
    Public Property AnywhereServiceStatus As ServiceControllerStatus
        Get
            Return _AnywhereServiceStatus
        End Get
        Set(value As ServiceControllerStatus)
            If Not _AnywhereServiceStatus.Equals(value) Then
                _AnywhereServiceStatus = value
                Call NotifyPropertyChanged("AnywhereServiceStatus")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Installs and starts the tunnel service. It first looks for an API key under hosted.apiKey in
    ''' config.json beside the service executable. If that file is missing, it checks an older
    ''' installation's config, copies any key found there to the clipboard and shows it with
    ''' instructions; a False result from that window abandons the install. Without a key, the user
    ''' may open the account page first. The service tool then runs elevated with install and then
    ''' start, each awaited until it exits. A failure reports the error and stops, and each step
    ''' refreshes the status in its Finally.
    ''' </summary>
    Private Async Sub InstallStartAnywhereTunnelMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles InstallStartAnywhereTunnelMenuItem.Click
        Call DebugCode.EnterMethod2()

        Dim apiKeyFound As Boolean

        Try
            Dim configFilePath As String = IO.Path.Combine(IO.Path.GetDirectoryName(My.Application.AnywhereTunnelServiceExePath), "config.json")

            If CheckFileExists(configFilePath) Then
                ' In VB a Nothing string compares equal to "", so a missing key and an empty key
                ' both fail this test. Only a non-empty key counts.
                If CStr(Newtonsoft.Json.Linq.JObject.Parse(IO.File.ReadAllText(configFilePath))("hosted")("apiKey")) > "" Then
                    apiKeyFound = True
                End If

            Else
                ' Look for the key of an older v5 tunnel service installation
                Dim oldConfigFilePath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86),
                                                                  "GaldeLio",
                                                                  "Myriad Remote Edit Server v5",
                                                                  "Tools",
                                                                  "AnywhereService",
                                                                  "config.json")

                If CheckFileExists(oldConfigFilePath) Then
                    Dim apiKey As String = CStr(Newtonsoft.Json.Linq.JObject.Parse(IO.File.ReadAllText(oldConfigFilePath))("hosted")("apiKey"))

                    If apiKey > "" Then
                        Clipboard.Clear()
                        Clipboard.SetText(apiKey)
                        apiKeyFound = True

                        Dim explanationText As String = My.Resources.DatabaseResources.EnterApiKeyForTunnelServiceExplanationText

                        Dim editWin As New MyriadMediaEngineCore6.UI.EditTextWindow With {
                            .Owner = Me,
                            .TextString = String.Format(explanationText, apiKey)
                        }

                        If Not editWin.ShowDialog() Then Return
                    End If
                End If
            End If

        Catch ex As Exception
        End Try

        ' An exception while reading either config also ends up here with no key found, so the
        ' user is still offered the account page.
        If Not apiKeyFound Then
            Dim takeToAccountText As String = My.Resources.DatabaseResources.DoYouWantToBeTakenToYourOnlineBRAccountToLocateYourMyriadAnywhereApiKeyPromptText
            Dim statusPageText As String = My.Resources.DatabaseResources.FromAnywhereCloudStatusPageYouCanSeeCurrentStatusByClickingOnManageAnywhereTunnelThenCopyApiKeyWindowsClipboardText

            If MessageBox.Show(String.Format("{1}{0}{0}{2}", vbLf, takeToAccountText, statusPageText),
                               GetApplicationTitle(),
                               MessageBoxButton.YesNo,
                               MessageBoxImage.Question) = MessageBoxResult.Yes Then
                Dim url As String = "https://vendor.example/anycloudsettings"

                Try
                    Process.Start(url)
                    ' Pauses two seconds after opening the page, before the elevated install
                    ' starts. If opening the page fails, the pause is skipped.
                    Await Task.Delay(2000)
                Catch ex As Exception
                End Try
            End If
        End If

        ' The wait cursor covers both tool runs. DisableCursorOverride is set before each error
        ' report.
        Using cursor = New WaitCursor

            ' The runas verb asks Windows to run the tool elevated. Declining the elevation prompt
            ' throws, and that is reported like any other failure.
            Try
                ' Run the tunnelService tool to install the service
                Using pstartTunnelServiceApp As Process = Process.Start(New ProcessStartInfo(My.Application.AnywhereTunnelServiceExePath, "install") With {.Verb = "runas"})
                    ' Checks every 100 ms until the tool process exits before going on.
                    While Not pstartTunnelServiceApp.HasExited
                        System.Threading.Thread.Sleep(100)
                    End While
                End Using
            Catch ex As Exception
                cursor.DisableCursorOverride = True
                Call DebugCode.ReportError(My.Resources.GeneralResources.RunningTunnelAppServiceToolToInstallServiceText,
                                            ex, False, False)
                Call DebugCode.ExitMethod2(, "failed")

                Return

            Finally
                ' Finally runs even after the Return in the catch, so the status is refreshed
                ' whether or not the install worked. It is silent, so no version warning appears
                ' at this point.
                CheckAnywhereServiceStatus(True)
            End Try

            Try
                ' Run the tunnelService tool to start the service
                Using pstartTunnelServiceApp As Process = Process.Start(New ProcessStartInfo(My.Application.AnywhereTunnelServiceExePath, "start") With {.Verb = "runas"})
                    While Not pstartTunnelServiceApp.HasExited
                        System.Threading.Thread.Sleep(100)
                    End While
                End Using
            Catch ex As Exception
                cursor.DisableCursorOverride = True
                Call DebugCode.ReportError(My.Resources.RemoteResources.RunningTunnelAppServiceToolToStartServiceErrorText,
                                            ex, False)
                Call DebugCode.ExitMethod2(, "failed")

                Return

            Finally
                ' Not silent here, so a running older service can still show its warning.
                CheckAnywhereServiceStatus(False)
            End Try

            _WindowWatcher.TrackEvent("AnywhereServiceInstalled")

            ' Waits briefly before the confirmation. The local status page is then opened by
            ' calling its click handler directly, which ignores its arguments.
            Await Task.Delay(1500)

            MessageBox.Show(My.Resources.RemoteResources.MyriadAnywhereServiceHasBeenInstalledText,
                    GetApplicationTitle(),
                    MessageBoxButton.OK,
                    MessageBoxImage.Information)

            OpenTunnelStatusMenuItem_Click(Nothing, Nothing)

        End Using

        Call DebugCode.ExitMethod2()
    End Sub

    ''' <summary>
    ''' Soft restart. After confirmation (default No), it posts an empty JSON object to the
    ''' service's local _Kill endpoint. Success is judged by whether the reply contains "true" in
    ''' any letter case: a reply such as {"ok":true} counts, and any reply without that word gives
    ''' the warning that suggests the force option. Network or HTTP errors are reported instead. The
    ''' status is refreshed in every case, and the usage event is recorded only when the request
    ''' completed without an exception.
    ''' </summary>
    Private Sub SoftRestartAnywhereTunnelMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles SoftRestartAnywhereTunnelMenuItem.Click
        Call DebugCode.EnterMethod2()

        Dim restartRes As MessageBoxResult = MessageBox.Show(My.Resources.RemoteResources.RestartTunnelAppServicelTemporarilyCloseConnectionsPromptText,
                GetApplicationTitle(),
                MessageBoxButton.YesNo,
                MessageBoxImage.Question,
                MessageBoxResult.No)

        If restartRes = MessageBoxResult.No Then
            Call DebugCode.ExitMethod2(, "User cancelled")
            Return
        End If

        Using cursor = New WaitCursor

            Try
                ' A new, empty JObject serialises to "{}".
                Dim postData = New Newtonsoft.Json.Linq.JObject().ToString

                Dim request As System.Net.HttpWebRequest = System.Net.WebRequest.Create("http://localhost:6016/_Kill")
                request.Method = "POST"

                Using writer = New System.IO.StreamWriter(request.GetRequestStream)
                    writer.Write(postData)
                End Using

                Dim response As System.Net.HttpWebResponse = request.GetResponse

                Using reader = New IO.StreamReader(response.GetResponseStream())
                    Dim res = reader.ReadToEnd
                    If res.IndexOf("true", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                        MessageBox.Show(My.Resources.RemoteResources.MyriadAnywhereServiceHasBeenRestartedText,
                                GetApplicationTitle(),
                                MessageBoxButton.OK,
                                MessageBoxImage.Information)
                    Else
                        MessageBox.Show(My.Resources.RemoteResources.MyriadAnywhereServiceMayNotHaveRestartedTryForceOptionText,
                                GetApplicationTitle(),
                                MessageBoxButton.OK,
                                MessageBoxImage.Warning)
                    End If
                End Using

            Catch ex As Exception
                cursor.DisableCursorOverride = True
                Call DebugCode.ReportError(My.Resources.RemoteResources.RunningTheTunnelAppServiceToolToRestartTheServiceErrorText,
                                            ex, False, False)
                Call DebugCode.ExitMethod2(, "failed")

                Return

            Finally
                CheckAnywhereServiceStatus(False)
            End Try

        End Using

        _WindowWatcher.TrackEvent("AnywhereServiceSoftRestarted")

        Call DebugCode.ExitMethod2()
    End Sub

    ''' <summary>
    ''' Force restart. Runs the service tool elevated with restart and waits for it to exit. The
    ''' success message depends only on the tool launching and exiting without an exception, not on
    ''' its exit code. The status refresh in Finally runs on both paths.
    ''' </summary>
    Private Sub RestartAnywhereTunnelMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles RestartAnywhereTunnelMenuItem.Click
        Call DebugCode.EnterMethod2()

        Dim restartRes As MessageBoxResult = MessageBox.Show(My.Resources.RemoteResources.ForceRestartTunnelAppServiceCloseConnectionsPromptText,
                GetApplicationTitle(),
                MessageBoxButton.YesNo,
                MessageBoxImage.Question,
                MessageBoxResult.No)

        If restartRes = MessageBoxResult.No Then
            Call DebugCode.ExitMethod2(, "User cancelled")
            Return
        End If

        Using cursor = New WaitCursor

            Try
                ' Run the tunnelService tool with a custom startup token
                Dim startInfo As New ProcessStartInfo(My.Application.AnywhereTunnelServiceExePath, "restart")
                startInfo.Verb = "runas"

                Using pstartTunnelServiceApp As Process = Process.Start(startInfo)
                    While Not pstartTunnelServiceApp.HasExited
                        System.Threading.Thread.Sleep(100)
                    End While
                End Using
            Catch ex As Exception
                cursor.DisableCursorOverride = True
                Call DebugCode.ReportError(My.Resources.RemoteResources.RunningTheTunnelAppServiceToolToForceTheServiceToRestartErrorText,
                                            ex, False, False)
                Call DebugCode.ExitMethod2(, "failed")

                Return

            Finally
                CheckAnywhereServiceStatus(False)
            End Try

        End Using

        MessageBox.Show(My.Resources.RemoteResources.MyriadAnywhereServiceHasBeenRestartedText,
                GetApplicationTitle(),
                MessageBoxButton.OK,
                MessageBoxImage.Information)

        _WindowWatcher.TrackEvent("AnywhereServiceRestarted")

        Call DebugCode.ExitMethod2()
    End Sub

    ''' <summary>
    ''' Uninstall is two elevated tool runs, stop and then uninstall. A failure in stop ends the
    ''' method before uninstall is attempted. The first status refresh is silent and the second may
    ''' show the version warning. The confirmation and usage event follow only when both steps
    ''' succeed.
    ''' </summary>
    Private Sub UninstallAnywhereTunnelMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles UninstallAnywhereTunnelMenuItem.Click
        Call DebugCode.EnterMethod2()

        Dim uninstallRes As MessageBoxResult = MessageBox.Show(My.Resources.RemoteResources.UninstallTunnelAppServiceWillStopRemoteConnectionsPromptText,
                GetApplicationTitle(),
                MessageBoxButton.YesNo,
                MessageBoxImage.Question,
                MessageBoxResult.No)

        If uninstallRes = MessageBoxResult.No Then
            Call DebugCode.ExitMethod2(, "User cancelled")
            Return
        End If

        Using cursor = New WaitCursor

            Try
                ' Run the tunnelService tool with a custom startup token
                Dim startInfo As New ProcessStartInfo(My.Application.AnywhereTunnelServiceExePath, "stop")
                startInfo.Verb = "runas"

                Using pstartTunnelServiceApp As Process = Process.Start(startInfo)
                    While Not pstartTunnelServiceApp.HasExited
                        System.Threading.Thread.Sleep(100)
                    End While
                End Using
            Catch ex As Exception
                cursor.DisableCursorOverride = True
                Call DebugCode.ReportError(My.Resources.RemoteResources.RunningTheTunnelAppServiceToolToStopTheServiceText,
                                            ex, False, False)
                Call DebugCode.ExitMethod2(, "failed")

                Return

            Finally
                CheckAnywhereServiceStatus(True)
            End Try

            Try
                ' Run the tunnelService tool with a custom startup token
                Dim startInfo As New ProcessStartInfo(My.Application.AnywhereTunnelServiceExePath, "uninstall")
                startInfo.Verb = "runas"

                Using pstartTunnelServiceApp As Process = Process.Start(startInfo)
                    While Not pstartTunnelServiceApp.HasExited
                        System.Threading.Thread.Sleep(100)
                    End While
                End Using
            Catch ex As Exception
                cursor.DisableCursorOverride = True
                Call DebugCode.ReportError(My.Resources.RemoteResources.RunningTheTunnelAppServiceToolToUninstallTheServiceText,
                                            ex, False, False)
                Call DebugCode.ExitMethod2(, "failed")

                Return

            Finally
                CheckAnywhereServiceStatus(False)
            End Try

        End Using

        MessageBox.Show(My.Resources.RemoteResources.TheMyriadAnywhereServiceHasBeenUninstalledText,
                GetApplicationTitle(),
                MessageBoxButton.OK,
                MessageBoxImage.Information)

        _WindowWatcher.TrackEvent("AnywhereServiceUnInstalled")

        Call DebugCode.ExitMethod2()
    End Sub

    ''' <summary>
    ''' Opens the tunnel service's local status page. If it cannot be launched, a message tells the
    ''' user how to reach it by hand. The install handler also calls this with Nothing arguments.
    ''' </summary>
    Private Sub OpenTunnelStatusMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles OpenTunnelStatusMenuItem.Click
        Dim url As String = "http://localhost:6016/"

        Try
            Process.Start(url)
        Catch ex As Exception
            MessageBox.Show(My.Resources.RemoteResources.OpenWebBrowserNavigateToLocalhostPort6016Text,
                        GetApplicationTitle(),
                        MessageBoxButton.OK,
                        MessageBoxImage.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern for the public cloud information site: launch it, or explain where to find it
    ''' if launching fails.
    ''' </summary>
    Private Sub AnywhereCloudInfoMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles AnywhereCloudInfoMenuItem.Click
        Dim url As String = "https://www.tunnelcloud.example/"

        Try
            Process.Start(url)
        Catch ex As Exception
            MessageBox.Show(My.Resources.RemoteResources.ForMoreInfoAboutMyriadAnywhereCloudVisitMyriadanywhereComText,
                        GetApplicationTitle(),
                        MessageBoxButton.OK,
                        MessageBoxImage.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Only the synchronous part of the check runs under the wait cursor. A background version ping
    ''' may finish after the cursor is restored.
    ''' </summary>
    Private Sub RefreshTunnelStatusMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles RefreshTunnelStatusMenuItem.Click
        Using cursor = New WaitCursor
            CheckAnywhereServiceStatus(False)

        End Using
    End Sub

#End Region

#Region "Tools"

    ''' <summary>
    ''' Modal connection-test window, owned by and centred over this one.
    ''' </summary>
    Private Sub TestConnectionToPlayoutMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles TestConnectionToPlayoutMenuItem.Click
        Dim win As New TestConnectionWindow With {
           .Owner = Me
        }

        CenterOverElement(win, Me)

        win.ShowDialog()
    End Sub

    ''' <summary>
    ''' Opens its own database instance, separate from the engine's internal database, using the
    ''' shared file locations and the server's single configured database name, and runs the station
    ''' information report on it. If opening fails, only the debug trace records it. Report errors
    ''' are passed to DebugCode.ReportError rather than thrown.
    ''' </summary>
    Private Async Sub StationInformationReportMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles StationInformationReportMenuItem.Click
        Call DebugCode.EnterMethod2()

        Dim database As New MyriadDatabase(Nothing, SharedSettings.FileLocations, Nothing)

        If Not Await database.OpenDatabaseAsync(My.Application.RemoteEditServerSettings.SingleDatabaseName,
                                                SharedSettings.FileLocations.SqlConnectionSettings.ConnectionString,
                                                New OpenDatabaseParams(True, False)) Then
            Call DebugCode.ExitMethod2(, "Database failed to open")
            Return
        End If

        Try
            Call GaldeLio.MyriadDatabaseCore6.UI.Reports.Station.RunStationInformationReport(Me, database, False)

            Call DebugCode.ExitMethod2(, "Success")

        Catch ex As Exception
            Call DebugCode.ReportError(My.Resources.PlayoutStringResources.DisplayingDatabaseStationInformationReportErrorText, ex, False, False)
            Call DebugCode.ExitMethod2(, "Failed")
        End Try
    End Sub

    Private _CurrentUser As MyriadUser
    ''' <summary>
    ''' Same change test as the other properties. LoginMenuItem_Click assigns it last, so bindings
    ''' only ever see a fully prepared user.
    ''' </summary>
    Public Property CurrentUser() As MyriadUser
        Get
            Return _CurrentUser
        End Get
        Set(ByVal value As MyriadUser)
            If _CurrentUser Is Nothing OrElse Not _CurrentUser.Equals(value) Then
                _CurrentUser = value
                Call NotifyPropertyChanged("CurrentUser")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Logs a user in through the directory database. The suggested login name is the last one
    ''' saved, or the Windows user name when none is saved. After login, users under MFA who have no
    ''' one-time-pin key yet are offered the setup window, and errors in that step do not stop the
    ''' login. The directory's current user is then replaced by a clone, preferences and permissions
    ''' are loaded into it, and only at the end is it published through CurrentUser.
    ''' </summary>
    Private Async Sub LoginMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles LoginMenuItem.Click
        Call DebugCode.EnterMethod2()

        My.Application.AppMetrics.TrackEvent("Login")

        Dim directoryDb As Directory6.DirectoryDatabase = My.Application.DirectoryDatabase
        Dim newUser As MyriadUser

        Try
            Dim loginName As String = My.Settings.LastLoginName

            If String.IsNullOrWhiteSpace(loginName) Then
                loginName = Environment.UserName
            End If

            If Not Await DirectoryUIMethods.LoginAsync(directoryDb, My.Application?.MainWindow, False, loginName, False) Then Return

            ' MFA is checked only when it is enabled both in general and for local authentication,
            ' and the user neither has MFA disabled nor is a system account.
            If directoryDb.DirectorySettings.IsMFAEnabled AndAlso
                directoryDb.DirectorySettings.IsMFAEnabledLocalAuth AndAlso
                Not directoryDb.CurrentUser.LoginDisableMFA AndAlso
                Not directoryDb.CurrentUser.IsSystemAccount Then

                Try
                    Dim otpKey As String = Await directoryDb.ReadUserOTPKeyAsync(directoryDb.CurrentUser.Reference)

                    ' AndAlso shows the prompt only when the key is empty. Its default button is
                    ' Yes.
                    If String.IsNullOrWhiteSpace(otpKey) AndAlso
                        MessageBox.Show(My.Resources.DatabaseResources.SysAdminSetupExtraSecurityNeedOneTimePinText,
                                        GetApplicationTitle(),
                                        MessageBoxButton.YesNo,
                                        MessageBoxImage.Question,
                                        MessageBoxResult.Yes) = MessageBoxResult.Yes Then
                        Await DirectoryUIMethods.ShowManageContactOTPAsync(directoryDb, My.Application.MainWindow, directoryDb.CurrentUser.Reference)
                    End If

                Catch ex As Exception
                End Try
            End If

        Catch ex As Exception
            Call DebugCode.ExitMethod2(, "Failed")
            Return
        End Try

        ' The clone replaces the directory's current user, so the directory and this window share
        ' the same new object, which receives the preferences below.
        newUser = New MyriadUser
        directoryDb.CurrentUser.CloneInto(newUser)
        directoryDb.CurrentUser = newUser

        With newUser
            My.Settings.LastLoginName = .LoginName

            Dim userPreferences As Preferences

            Try
                My.Settings.Save()
            Catch ex As Exception
            End Try

            ' A Nothing result stops the login here. The directory already holds the clone, but
            ' CurrentUser keeps its previous value.
            userPreferences = Preferences.LoadUserPreferences(.LoginName, My.Application.SharedSettings.FileLocations.Users, My.Application.CmdLineSilent)

            If userPreferences Is Nothing Then
                Call DebugCode.ExitMethod2(, "failed to PreferenceStrings.LoadUserPreferences")
                Return
            End If

            .Preferences = userPreferences
            .Preferences.SendPreferenceMetrics()
            .FillMyriadPermissions()

            ' A home item of 0 is replaced by the start of the user's personal media range when
            ' that start is positive. With a range starting at 5000 the home item becomes 5000,
            ' and a start of 0 leaves it at 0.
            If .Preferences.MediaItems.HomeItemMediaId = 0 Then
                If .MyriadPermissions?.MediaItems IsNot Nothing AndAlso .MyriadPermissions.MediaItems.PersonalMediaRangeStartId > 0 Then
                    .Preferences.MediaItems.HomeItemMediaId = .MyriadPermissions.MediaItems.PersonalMediaRangeStartId
                End If
            End If

            ' The warning is shown only to users who may edit application settings, only on
            ' Windows versions below 10, and only until it is hidden. Answering No sets the
            ' preference that hides it next time.
            If .MyriadPermissions.General.CanEditApplicationSettings AndAlso
                Not .Preferences.General.HideOSWarningMessage AndAlso
                Environment.OSVersion.Version.Major < 10 Then

                If MessageBox.Show(My.Resources.DatabaseResources.RunningOlderVersionOfWindowsText,
                                   GetApplicationTitle(),
                                   MessageBoxButton.YesNo,
                                   MessageBoxImage.Exclamation) = MessageBoxResult.No Then
                    .Preferences.General.HideOSWarningMessage = True
                End If
            End If
        End With

        CurrentUser = newUser

        Call DebugCode.ExitMethod2(, "Completed")
    End Sub

    Private Async Sub LogoutMenu_Click(sender As Object, e As RoutedEventArgs) Handles LogoutMenu.Click
        ' Does nothing unless a user is logged in here and the prompt is confirmed (default No).
        If _CurrentUser Is Nothing OrElse
            MessageBox.Show(My.Resources.RemoteResources.LogoutOfMyriadRemoteEditServerPromptText,
                            GetApplicationTitle(),
                            MessageBoxButton.YesNo,
                            MessageBoxImage.Question,
                            MessageBoxResult.No) = MessageBoxResult.No Then Return

        Call DebugCode.EnterMethod2()

        My.Application.AppMetrics.TrackEvent("Logout")

        ' If the directory has no current user, only the local CurrentUser is cleared. Otherwise a
        ' directory logout is attempted with failures ignored, SuppressApplicationMessageBoxes is
        ' set to True, and CurrentUser is cleared.
        If My.Application.DirectoryDatabase.CurrentUser Is Nothing Then
            CurrentUser = Nothing
            Call DebugCode.ExitMethod2(, "No user logged in")
            Return
        End If

        If My.Application?.DirectoryDatabase IsNot Nothing Then
            Try
                Await My.Application.DirectoryDatabase.LogoutAsync()
            Catch ex As Exception
            End Try
        End If

        My.Application.SuppressApplicationMessageBoxes = True

        CurrentUser = Nothing

        Call DebugCode.ExitMethod2()
    End Sub

    ''' <summary>
    ''' Keeps a single user management window. If one is already open among the application's
    ''' windows, it is restored from minimised and activated instead of opening another. Otherwise
    ''' the engine's internal database is handed to UserManagement before opening.
    ''' </summary>
    Private Async Sub UserManagementMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles UserManagementMenuItem.Click
        Dim existingWindow As Directory6.UI.ContactCollectionUi.ContactCollectionWindow =
            CType(My.Application.Windows.Cast(Of Object)().Where(Function(w As Object) TypeOf w Is Directory6.UI.ContactCollectionUi.ContactCollectionWindow).FirstOrDefault(),
                  Directory6.UI.ContactCollectionUi.ContactCollectionWindow)

        If existingWindow IsNot Nothing Then
            Try
                If existingWindow.WindowState = Windows.WindowState.Minimized Then
                    existingWindow.WindowState = Windows.WindowState.Normal
                End If

                existingWindow.Activate()
            Catch ex As Exception
            End Try

            Return
        End If

        UserManagement.MyriadDatabase = RemoteEditEngine.Current.InternalMyriadDatabase
        Await UserManagement.OpenUserManagementAsync(Me)
    End Sub

    Private Async Sub UserHistoryMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles UserHistoryMenuItem.Click
        Await DirectoryUIMethods.ShowHistoryWindowAsync(My.Application.DirectoryDatabase, Me)
    End Sub

    Private Sub UserSummaryMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles UserSummaryMenuItem.Click
        Call DebugCode.EnterMethod2()

        ' Report failures are passed to DebugCode.ReportError rather than thrown.
        Try
            Call GaldeLio.MyriadDatabaseCore6.UI.Reports.Users.RunUsersSummaryReport(Me, My.Application.DirectoryDatabase, False)

            Call DebugCode.ExitMethod2(, "Success")

        Catch ex As Exception
            Call DebugCode.ReportError(My.Resources.DatabaseResources.DisplayingTheUserSummaryReportText, ex, False, False)
            Call DebugCode.ExitMethod2(, "Failed")

            Return
        End Try
    End Sub

    Private Async Sub DirectorySettingsMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles DirectorySettingsMenuItem.Click
        ' UserManagement's permission editor is passed as a callback, so security group
        ' permissions can be edited from within the directory settings.
        Await DirectoryUIMethods.ShowSettingsAsync(My.Application.DirectoryDatabase, Me, AddressOf UserManagement.EditSecurityGroupPermissionsAsync)
    End Sub

    Private Sub ShowRESTInformationMenuItem_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles ShowRESTInformationMenuItem.Click
        Dim webControlAddress As String = MyriadCore6.Connections.SharedFn.GetRemoteEditServerv6ServiceAddress("127.0.0.1", RemoteEditEngine.Current.WebControlPort, False) & "/swagger"
        Dim useTestPort As Boolean = My.Application.RemoteEditServerSettings.OpenTestWebControlPort

        If useTestPort Then
            Dim res As MessageBoxResult = System.Windows.MessageBox.Show(My.Resources.RemoteResources.OpenRESTAPIDocsViaHttpRESTAPITestingPortPromptText,
                       GetApplicationTitle(), System.Windows.MessageBoxButton.YesNoCancel, System.Windows.MessageBoxImage.Question)

            If res = System.Windows.MessageBoxResult.Cancel Then Return

            If res = System.Windows.MessageBoxResult.Yes Then
                webControlAddress = My.Application.RemoteEditServerSettings.OpenApiSwaggerTestUrl
            End If
        End If

        Try
            Process.Start(webControlAddress)
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
