' Hosts the main window of the auto importer. It lists the importer groups held by the
' application's import engine and lets the user add, duplicate, edit, delete, export, import and
' replicate them. Every change that writes a group to local storage follows one order: stop the
' engine watching for settings changes, write through ImporterGroupStorage, add or replace the
' group in the engine only if the write succeeds, then start watching again. The group commands
' are Prism DelegateCommands whose availability is re-checked whenever SelectedGroup changes.
' Closing and exiting both go through My.Application.ExitInProgress, so shutdown starts once and
' the close prompt is skipped when an exit is already under way.
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports GaldeLio.Common6
Imports GaldeLio.Common6.Metrics.WindowWatcher
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadCore6.Connections
Imports GaldeLio.MyriadCore6.Connections.Responses
Imports GaldeLio.MyriadCore6.Replication
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups
Imports GaldeLio.MyriadDatabaseCore6.ImporterGroups.Storage
Imports GaldeLio.MyriadDatabaseCore6.Notifications
Imports GaldeLio.MyriadDatabaseCore6.Stations
Imports GaldeLio.MyriadDatabaseCore6.Stations.Settings.Connections
Imports GaldeLio.MyriadDatabaseCore6.UI
Imports GaldeLio.MyriadDatabaseCore6.UI.DatabaseCoreUIStatic
Imports GaldeLio.MyriadDatabaseCore6.UI.ImporterGroups
Imports GaldeLio.MyriadDatabaseCore6.UI.Replication
Imports GaldeLio.MyriadMediaEngineCore6
Imports GaldeLio.MyriadMediaEngineCore6.UI.RemoteConnections
Imports GaldeLio.MyriadPlayoutCore6.Connections.SignalR
Imports Microsoft.Win32
Imports Prism.Commands
Imports System.Threading.Tasks
Imports Telerik.Windows

Friend Class MainWindow
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Raises PropertyChanged for the given name. Every property in this class passes its own name
    ''' as a literal string, so renaming a property means updating that string too.
    ''' </summary>
    Protected Friend Sub NotifyPropertyChanged(propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Sends usage events for this window. CheckForUpdatesAsync and the replication routine send
    ''' their named events through it.
    ''' </summary>
    Private ReadOnly _WindowWatcher = New Metrics.WindowWatcher(Me)

    Public ReadOnly Property SharedSettings As SharedSettings
        Get
            Return My.Application.SharedSettings
        End Get
    End Property

    ''' <summary>
    ''' Returns ToolsSharedSettings.Current on every read. ExecuteAutoImporterSettings reloads that
    ''' same instance after the settings dialog, so bindings see the re-read profile.
    ''' </summary>
    Public ReadOnly Property ToolsSharedSettings As MyriadPlayout6.Tools.ToolsSharedSettings
        Get
            Return MyriadPlayout6.Tools.ToolsSharedSettings.Current
        End Get
    End Property

    ''' <summary>
    ''' Exposes the engine that owns the group list. Loaded raises PropertyChanged for it so
    ''' bindings re-read it once the window has been shown.
    ''' </summary>
    Public ReadOnly Property ImporterEngine As AutoImporter.AutoImportEngine
        Get
            Return My.Application.ImporterEngine
        End Get
    End Property

    Private _SharedLoggingViewModel As MyriadMediaEngineCore6.AppLogViewModel
    ''' <summary>
    ''' Built lazily from the engine's SharedLogging on the first read. While the engine or its log
    ''' is Nothing, the getter returns Nothing and tries again on the next read.
    ''' </summary>
    Public Property SharedLoggingViewModel As MyriadMediaEngineCore6.AppLogViewModel
        Get
            If Me._SharedLoggingViewModel Is Nothing Then
                Dim sharedLog As AppLog = My.Application.ImporterEngine?.SharedLogging
                If sharedLog IsNot Nothing Then
                    Me._SharedLoggingViewModel = New MyriadMediaEngineCore6.AppLogViewModel(sharedLog)
                End If
            End If
            Return Me._SharedLoggingViewModel
        End Get
        Set(value As MyriadMediaEngineCore6.AppLogViewModel)
            ' Raises the change only when the value differs. When the field is Nothing it raises
            ' even if the new value is also Nothing.
            If Me._SharedLoggingViewModel Is Nothing OrElse Not Me._SharedLoggingViewModel.Equals(value) Then
                Me._SharedLoggingViewModel = value
                Me.NotifyPropertyChanged("SharedLoggingViewModel")
            End If
        End Set
    End Property

#Region "Window Loading/Closing"

    ''' <summary>
    ''' Runs once the window handle exists. The background hook is attached only in the dark theme;
    ''' in any other theme nothing is hooked.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(ByVal e As System.EventArgs)
        MyBase.OnSourceInitialized(e)
        If Common6.UI.TelerikMethods.Current.IsDarkTheme Then
            Common6.UI.BackgroundColourManager.HookWindowForBackground(Me)
        End If
    End Sub

    ''' <summary>
    ''' Sets the element culture and the window title, wires the history list, then loads the two
    ''' saved sort options before applying the view sorting once.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        EnterMethod()

        SetFrameworkElementCulture(Me)

        With My.Application
            Dim title As String = .Info.Title

            ' The title gains a profile suffix unless the profile is the default one, compared
            ' ignoring case. For example, a profile named "Studio" gives "Title (Profile:
            ' Studio)", while "profile1" leaves the bare title.
            If Not .SharedSettings.ProfileName.Equals("Profile1", StringComparison.CurrentCultureIgnoreCase) Then
                title &= String.Format(" (Profile: {0})", .SharedSettings.ProfileName)
            End If

            Me.Title = title

            Me.SystemTrayIcon.ToolTipText = My.Application.Info.Title
            ' Each entry added to the history list scrolls it into view (see
            ' HistoryListView_CollectionChanged).
            AddHandler DirectCast(Me.HistoryListView.Items, INotifyCollectionChanged).CollectionChanged, AddressOf HistoryListView_CollectionChanged
            Me.NotifyPropertyChanged("ImporterEngine")

            ' Assigns the backing fields directly rather than through the properties. The property
            ' setters would save settings and re-sort once per option; here a single
            ' UpdateViewSorting call applies both options.
            _SortGroupsAlphabetically = My.Settings.SortGroupsAlphabetically
            _GroupByItemType = My.Settings.GroupByItemType
            Me.NotifyPropertyChanged("SortGroupsAlphabetically")
            Me.NotifyPropertyChanged("GroupByItemType")
            Me.UpdateViewSorting()
        End With

        ' Passing False lets the registry option decide whether the version history page opens at
        ' start-up.
        Me.DisplayVersionHistoryInformation(False)

        ExitMethod()
    End Sub

    Private Sub MainWindow_StateChanged(sender As Object, e As EventArgs) Handles Me.StateChanged
        ' When the tray option is on, minimising hides the window completely rather than leaving
        ' it on the taskbar. OpenApp is the way back.
        If Me.WindowState = WindowState.Minimized AndAlso My.Application.AutoImporterSettings.MinimizeToSystemTray Then
            Me.Hide()

            'Show a balloon if it hasn't been shown before
            If Not My.Settings.ShowTrayPopup Then
                ' The flag is set before the balloon is shown, so the balloon appears only the
                ' first time the window goes to the tray. If saving fails, the flag still holds
                ' for the rest of this session.
                My.Settings.ShowTrayPopup = True
                Try
                    My.Settings.Save()
                Catch ex As Exception
                    'Failed to save setting
                End Try

                Me.ShowBalloonTip("Myriad Media Auto Importer", MyriadDatabaseCore6.My.Resources.ImporterGroupResources.AutoImporterIsRunningTaskbarText, Hardcodet.Wpf.TaskbarNotification.BalloonIcon.Info)
            End If
        End If
    End Sub

    Private Sub HistoryListView_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        ' Only Add actions scroll, and only to the first new item. Removals, moves and resets
        ' leave the scroll position alone.
        If e.Action = NotifyCollectionChangedAction.Add Then
            Me.HistoryListView.ScrollIntoView(e.NewItems(0))
        End If
    End Sub

#End Region

#Region "System Tray Icon"

    Public Sub ShowBalloonTip(title As String, message As String, icon As Hardcodet.Wpf.TaskbarNotification.BalloonIcon)
        Me.SystemTrayIcon.ShowBalloonTip(title, message, icon)
    End Sub

#End Region

#Region "Groups List Commands"

    Private _SelectedGroup As ImporterGroup
    Public Property SelectedGroup As ImporterGroup
        Get
            Return Me._SelectedGroup
        End Get
        Set(value As ImporterGroup)
            ' Setting Nothing while the field is already Nothing still raises the notifications.
            ' Every real change refreshes CanExecute on the four group commands, so their buttons
            ' enable or disable with the selection.
            If Me._SelectedGroup Is Nothing OrElse Not Me._SelectedGroup.Equals(value) Then
                Me._SelectedGroup = value
                Me.NotifyPropertyChanged("SelectedGroup")
                Me.EditGroupCommand.RaiseCanExecuteChanged()
                Me.DuplicateGroupCommand.RaiseCanExecuteChanged()
                Me.DeleteGroupCommand.RaiseCanExecuteChanged()
                Me.ExportGroupCommand.RaiseCanExecuteChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The command parameter is the group to act on. CanExecute only checks that the parameter is
    ''' not Nothing.
    ''' </summary>
    Private _DuplicateGroupCommand As New DelegateCommand(Of ImporterGroup)(AddressOf ExecuteDuplicateGroup, AddressOf CanExecuteDuplicateGroup)
    Public ReadOnly Property DuplicateGroupCommand As DelegateCommand(Of ImporterGroup)
        Get
            Return Me._DuplicateGroupCommand
        End Get
    End Property
    ''' <summary>
    ''' Works on a fresh copy read from storage, never on the engine's live group. Cancelling the
    ''' dialog therefore leaves the running importer untouched.
    ''' </summary>
    Private Async Sub ExecuteDuplicateGroup(arg As ImporterGroup)
        If arg Is Nothing Then Exit Sub

        Dim result As ImporterGroup = Await My.Application.MyriadDatabase.ImporterGroupStorage.ReadImporterGroupAsync(arg.Reference, True, False)
        If result Is Nothing Then Exit Sub

        With result
            ' A zero reference, reset import bookmarks and zeroed subscription keys turn the copy
            ' into a new group with no import history. The subscription entries themselves are
            ' kept on the copy.
            .Reference = 0
            .GroupName = String.Format(MyriadDatabaseCore6.My.Resources.ImporterGroupResources.GroupNameDuplicateParenthesesText, result.GroupName)
            .LastSuccessfulImportMediaId = 0
            .LastCheckedDateUtc = DateTime.MinValue
            .LastSuccessfulImportDateUtc = DateTime.MinValue
            If .NotificationSubscriptions IsNot Nothing Then
                For Each s In .NotificationSubscriptions
                    s.SubscriptionReference = 0
                    s.NotificationReference = 0
                Next
            End If
        End With

        'Update any new or changed attributes
        Await My.Application.MyriadDatabase.CacheAllStationAttributesAsync()

        ' The copy is shown in the settings window. Only a True result continues; False or Nothing
        ' abandons the copy without storing anything.
        Dim frmReplaceImporter As New GroupSettingsWindow(My.Application.MyriadDatabase) With {
            .ImporterGroup = result,
            .Owner = Me
        }

        Dim res As Boolean? = frmReplaceImporter.ShowDialog()
        If res Then
            ' Watching stops during the write and restarts afterwards whether or not the write
            ' succeeded.
            Me.ImporterEngine.StopWatchingForSettingsChanges()

            Dim writeResult = Await My.Application.MyriadDatabase.ImporterGroupStorage.WriteImporterGroupAsync(result, Nothing)

            ' On success the copy gets its own logging view model and joins the engine. A failed
            ' write whose message is empty shows nothing.
            If IsSuccess(writeResult)
                result.SetupLoggingViewModel()
                Me.ImporterEngine.AddImporterGroup(result)
            ElseIf writeResult?.FailOrExceptionMessage <> "" Then
                MessageBox.Show(writeResult.FailOrExceptionMessage, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
            Await Me.ImporterEngine.StartWatchingForSettingsChangesAsync()
        End If
    End Sub
    Private Function CanExecuteDuplicateGroup(arg As ImporterGroup) As Boolean
        Return arg IsNot Nothing
    End Function

    Private _EditGroupCommand As New DelegateCommand(Of ImporterGroup)(AddressOf ExecuteEditGroup, AddressOf CanExecuteEditGroup)
    Public ReadOnly Property EditGroupCommand As DelegateCommand(Of ImporterGroup)
        Get
            Return Me._EditGroupCommand
        End Get
    End Property
    ''' <summary>
    ''' Called both by the edit command and by a double-click on a list row. The group is re-read
    ''' from storage so the edits start from what is saved; a missing result, or a Nothing argument,
    ''' shows a warning and stops.
    ''' </summary>
    Private Async Sub ExecuteEditGroup(arg As ImporterGroup)
        Dim result As ImporterGroup = Nothing
        If arg IsNot Nothing Then
            result = Await My.Application.MyriadDatabase.ImporterGroupStorage.ReadImporterGroupAsync(arg.Reference, True, False)
        End If

        If result Is Nothing Then
            MessageBox.Show(MyriadDatabaseCore6.My.Resources.ImporterGroupResources.GroupNotFoundInDatabaseMayHaveBeenDeletedErrorText, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)
            Exit Sub
        End If

        ' Copies the live group's log and its view model onto the fresh copy, so the history shown
        ' for this group carries on after ReplaceGroup.
        result.Logging = arg.Logging
        result.LoggingViewModel = arg.LoggingViewModel


        'Update any new or changed attributes
        Await My.Application.MyriadDatabase.CacheAllStationAttributesAsync()


        Dim frmReplaceImporter As New GroupSettingsWindow(My.Application.MyriadDatabase) With {.ImporterGroup = result}
        frmReplaceImporter.Owner = Me

        ' For a cloud source, the helper is initialised on a worker thread and the UI thread waits
        ' for it before the dialog opens. A failure is reported without stopping the edit, and the
        ' helper is still handed to the window.
        If result.Settings.SourceType = GroupSettings.SourceTypeEnum.Dropbox Then
            Dim dropboxHelper = New DropboxHelper
            Dim dropboxTask = Task.Run(Async Function()
                                           Await dropboxHelper.InitialiseAsync(result.Settings, "Myriad Auto Importer", True, "YOUR_DROPBOX_APP_KEY", "YOUR_DROPBOX_APP_SECRET", result.Settings.IncludeSubDirectories)
                                       End Function)
            Try
                Task.WaitAll(dropboxTask)
            Catch ex As Exception
                ReportError(MyriadDatabaseCore6.My.Resources.ImporterGroupResources.PreparingTheSettingsToBeEditedErrorText, ex, False)
            End Try
            frmReplaceImporter.DropboxHelper = dropboxHelper
        End If

        ' Same pattern as Dropbox. The OneDrive helper receives the whole group and the database
        ' rather than only the settings.
        If result.Settings.SourceType = GroupSettings.SourceTypeEnum.OneDrive Then
            Dim oneDriveHelper = New AutoImporterOneDriveHelper
            Dim oneDriveTask = Task.Run(Async Function()
                                            Await oneDriveHelper.InitialiseAsync(result, "Myriad Auto Importer", My.Application.MyriadDatabase)
                                        End Function)
            Try
                Task.WaitAll(oneDriveTask)
            Catch ex As Exception
                ReportError(MyriadDatabaseCore6.My.Resources.ImporterGroupResources.PreparingTheSettingsToBeEditedErrorText, ex, False)
            End Try
            frmReplaceImporter.OneDriveHelper = oneDriveHelper
        End If

        Dim res As Boolean? = frmReplaceImporter.ShowDialog()
        If res Then
            Me.ImporterEngine.StopWatchingForSettingsChanges()

            Dim writeResult = Await My.Application.MyriadDatabase.ImporterGroupStorage.WriteImporterGroupAsync(result, Nothing)

            If IsSuccess(writeResult)
                ' After a successful write, the copy's NotificationSubscriptions are cleared and
                ' SetupLoggingViewModel is called before the copy replaces arg in the engine.
                result.NotificationSubscriptions = Nothing
                result.SetupLoggingViewModel()
                Me.ImporterEngine.ReplaceGroup(arg, result)
            ElseIf writeResult?.FailOrExceptionMessage <> "" Then
                MessageBox.Show(writeResult.FailOrExceptionMessage, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
            Await Me.ImporterEngine.StartWatchingForSettingsChangesAsync()
        End If
    End Sub
    Private Function CanExecuteEditGroup(arg As ImporterGroup) As Boolean
        Return arg IsNot Nothing
    End Function

    ''' <summary>
    ''' Reuses CanExecuteEditGroup, which only requires a group that is not Nothing.
    ''' </summary>
    Private _DeleteGroupCommand As New DelegateCommand(Of ImporterGroup)(AddressOf ExecuteDeleteGroup, AddressOf CanExecuteEditGroup)
    Public ReadOnly Property DeleteGroupCommand As DelegateCommand(Of ImporterGroup)
        Get
            Return Me._DeleteGroupCommand
        End Get
    End Property
    ''' <summary>
    ''' Asks up to two questions, both defaulting to No: one for any delete and a second when the
    ''' group is still enabled. Answering No to either exits before the engine is touched.
    ''' </summary>
    Private Async Sub ExecuteDeleteGroup(arg As ImporterGroup)
        If arg Is Nothing OrElse MessageBox.Show(String.Format(MyriadDatabaseCore6.My.Resources.ImporterGroupResources.DeleteImporterGroupPromptText, arg.GroupName), GetApplicationTitle, MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.No Then Exit Sub

        'Also check if group is enabled
        If arg.IsEnabled AndAlso MessageBox.Show(String.Format(MyriadDatabaseCore6.My.Resources.ImporterGroupResources.ImporterGroupStillActiveDefinitelyDeletePromptText, arg.GroupName), GetApplicationTitle(), MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.No Then Exit Sub

        Me.ImporterEngine.StopWatchingForSettingsChanges()

        ' Removes the group from the engine first. If storage reports that the delete failed, the
        ' group is added back so the engine matches storage again.
        Me.ImporterEngine.RemoveGroup(arg)

        If Not Await My.Application.MyriadDatabase.ImporterGroupStorage.DeleteImporterGroupAsync(arg.Reference, False) Then Me.ImporterEngine.AddImporterGroup(arg)

        Await Me.ImporterEngine.StartWatchingForSettingsChangesAsync()
    End Sub

    Private _ExportGroupCommand As New DelegateCommand(Of ImporterGroup)(AddressOf ExportGroup, AddressOf CanExportGroup)
    Public ReadOnly Property ExportGroupCommand As DelegateCommand(Of ImporterGroup)
        Get
            Return Me._ExportGroupCommand
        End Get
    End Property
    Private Function CanExportGroup(item As ImporterGroup) As Boolean
        Return item IsNot Nothing
    End Function
    ''' <summary>
    ''' Exports only the group's Settings to an .aic file chosen by the user. Cancelling either the
    ''' credentials prompt or the save dialog exits with nothing written.
    ''' </summary>
    Private Async Sub ExportGroup(item As ImporterGroup)
        If item Is Nothing Then Exit Sub

        Dim result As ImporterGroup = Await My.Application.MyriadDatabase.ImporterGroupStorage.ReadImporterGroupAsync(item.Reference, True, False)

        If result Is Nothing Then
            MessageBox.Show(MyriadDatabaseCore6.My.Resources.ImporterGroupResources.GroupNotFoundInDatabaseMayHaveBeenDeletedErrorText, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)
            Exit Sub
        End If

        'Check if we need to clear credentials from the copy (need to clear from the copy not the
        'original or we will clear the credentials in the Auto Importer if we replace with the copy)
        With result.Settings
            ' FTP sources always get the login prompt, and NAS sources get it only when they need
            ' credentials; Dropbox and OneDrive get the account prompt. Any other source is
            ' exported as read. ClearCredentials receives True for the login case and False for
            ' the web-service case.
            If .SourceType = GroupSettings.SourceTypeEnum.Ftp OrElse (.SourceType = GroupSettings.SourceTypeEnum.Nas AndAlso .RequiresCredentials) Then
                'FTP or NasWithCredentials
                Dim dr As MsgBoxResult = MsgBox(MyriadDatabaseCore6.My.Resources.ImporterGroupResources.DoYouWantToExportLoginNameAndPasswordPromptText, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, MyriadDatabaseCore6.My.Resources.ImporterGroupResources.ExportAutoImporterGroupText)
                If dr = MsgBoxResult.Cancel Then
                    Exit Sub
                ElseIf dr = MsgBoxResult.No Then
                    'Remove credentials
                    .ClearCredentials(True)
                End If
            ElseIf .SourceType = GroupSettings.SourceTypeEnum.Dropbox OrElse .SourceType = GroupSettings.SourceTypeEnum.OneDrive Then
                'Dropbox or OneDrive
                Dim dr As MsgBoxResult = MsgBox(MyriadDatabaseCore6.My.Resources.ImporterGroupResources.DoYouWantToExportWebServiceAccountDetailsPromptText, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, MyriadDatabaseCore6.My.Resources.ImporterGroupResources.ExportAutoImporterGroupText)
                If dr = MsgBoxResult.Cancel Then
                    Exit Sub
                ElseIf dr = MsgBoxResult.No Then
                    'Remove credentials
                    .ClearCredentials(False)
                End If
            End If
        End With

        Dim saveDialog As New SaveFileDialog

        ' The suggested name is the sanitised group name plus .aic. The user's choice in the
        ' dialog replaces it.
        Dim filename As String = SanitiseFilename(item.GroupName, "") & ".aic"

        With saveDialog
            .Filter = "Auto Importer configuration files|*.aic"
            .FilterIndex = 0
            .FileName = filename

            .Title = MyriadDatabaseCore6.My.Resources.ImporterGroupResources.ExportAutoImporterConfigurationFileText
            .OverwritePrompt = True
            .CheckPathExists = True

            Try
                ' ShowDialog returns False or Nothing when cancelled, and Not on either value
                ' exits.
                Dim dr As Boolean? = .ShowDialog(Window.GetWindow(Me))
                If Not dr Then Exit Sub
            Catch ex As Exception
                ReportError(MyriadDatabaseCore6.My.Resources.ImporterGroupResources.DisplayingTheSaveAsDialogWindowToExportTheAutoImporterConfigErrorText, ex, False)
                Exit Sub
            End Try

            filename = .FileName
        End With

        'Export
        My.Application.MyriadDatabase.ImporterGroupStorage.ExportImporterGroup(result.Settings, filename, False)
    End Sub

#End Region

#Region "Open/Close App"

    ''' <summary>
    ''' Closing goes through MainWindow_Closing, so the user is still asked to confirm.
    ''' </summary>
    Private Sub FileExitMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles FileExitMenu.Click
        Try
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Always executable. The ExitInProgress guard inside ExitApplication handles repeated use.
    ''' </summary>
    Private _ExitCommand As New DelegateCommand(AddressOf ExitApplication, AddressOf CanExitApplication)
    Public ReadOnly Property ExitCommand As DelegateCommand
        Get
            Return Me._ExitCommand
        End Get
    End Property
    Private Function CanExitApplication() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Returns immediately while a shutdown is already running, so repeated invocations do nothing.
    ''' </summary>
    Private Async Sub ExitApplication()
        If My.Application.ExitInProgress Then Exit Sub

        ' Set first, as the update handler's exit does, so closing the window asks no confirmation.
        My.Application.ExitInProgress = True
        Await My.Application.ShutdownApplicationAsync(Application.ExitCodesEnum.Ok, False)
    End Sub

    ''' <summary>
    ''' No CanExecute is supplied, so the command is always available.
    ''' </summary>
    Private _OpenAppCommand As New DelegateCommand(AddressOf OpenApp)
    Public ReadOnly Property OpenAppCommand As DelegateCommand
        Get
            Return Me._OpenAppCommand
        End Get
    End Property
    ''' <summary>
    ''' Reverses the tray hide: the window is shown, put back on the taskbar, restored from
    ''' minimised and brought to the front.
    ''' </summary>
    Private Sub OpenApp()
        Me.Show()
        Me.ShowInTaskbar = True
        Me.WindowState = WindowState.Normal
        Me.Activate()
    End Sub

#End Region

#Region "General Commands"

    ''' <summary>
    ''' Only a ListBoxItem sender whose DataContext is an ImporterGroup opens the editor. This takes
    ''' the same path as the edit command but skips its CanExecute check.
    ''' </summary>
    Private Sub GroupsList_RowDoubleClick(sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        If TypeOf sender Is ListBoxItem Then
            Dim item As ImporterGroup = TryCast(DirectCast(sender, ListBoxItem).DataContext, ImporterGroup)
            If item Is Nothing Then Exit Sub

            ExecuteEditGroup(item)
        End If
    End Sub

    Private Sub VersionHistoryMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles VersionHistoryMenuItem.Click
        Me.DisplayVersionHistoryInformation(True)
    End Sub

    ''' <summary>
    ''' True opens the history page unconditionally. False defers to the ShowVersionHistoryOnStartup
    ''' value read through CalriDex.ReadDWord, which defaults to 1 when the value is absent.
    ''' </summary>
    Private Sub DisplayVersionHistoryInformation(forceDisplay As Boolean)
        Dim filename = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Docs", "MyriadSupportApplicationsVersionHistory.html")
        Try
            ' Any exception inside this outer Try is swallowed by the final Catch, so nothing is
            ' shown and nothing is saved.
            Dim fileWriteDate As Date = IO.File.GetLastWriteTimeUtc(filename)
            If Not forceDisplay Then
                ' A value other than 0, 1 or 2 matches no case and leaves forceDisplay False.
                Select Case CalriDex.ReadDWord(CalriDex.HiveConstants.HKEY_CURRENT_USER, SharedSettings.SharedHkcuRegistryKeyBase, "ShowVersionHistoryOnStartup", 1)
                    Case 0 '0=Never Show
                        forceDisplay = False
                    Case 2 '2=Always Show
                        forceDisplay = True
                    Case 1 '1=If New
                        Dim dtLast As Date = Date.SpecifyKind(My.Settings.LastVersionInformationDateUtc, DateTimeKind.Utc)
                        ' The file's write time must exceed the stored time by more than two
                        ' seconds. For example, with a stored time of 10:00:00, a file written at
                        ' 10:00:01 stays hidden and one written at 10:00:03 opens.
                        If fileWriteDate > dtLast.AddSeconds(2) Then
                            'Modified since last check
                            forceDisplay = True
                        End If
                End Select
            End If
            If forceDisplay Then
                Try
                    System.Diagnostics.Process.Start(filename)
                Catch ex As Exception
                    'Failed to display help - probably haven't installed setup yet
                End Try

                'Update latest time
                My.Settings.LastVersionInformationDateUtc = fileWriteDate
                ' Storing the file's own write time keeps the "If New" mode quiet until the file
                ' changes again. This runs even when opening the page failed.
                Try
                    My.Settings.Save()
                Catch ex As Exception
                    'Failed to save setting
                End Try
            End If

        Catch ex2 As Exception
            'Failed to check for file
        End Try
    End Sub


    Private _AutoImporterSettingsCommand As New DelegateCommand(AddressOf ExecuteAutoImporterSettings, AddressOf CanExecuteAutoImporterSettings)
    Public ReadOnly Property AutoImporterSettingsCommand As DelegateCommand
        Get
            Return Me._AutoImporterSettingsCommand
        End Get
    End Property
    Private Function CanExecuteAutoImporterSettings() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Edits fresh copies loaded from the current profile, so cancelling leaves the live settings
    ''' untouched. On OK the edited importer settings replace the application's copy and the tools
    ''' settings are reloaded; the edited shared settings copy is not assigned back here.
    ''' </summary>
    Private Sub ExecuteAutoImporterSettings()
        Dim editSharedSettings As New SharedSettings
        editSharedSettings.LoadProfile(My.Application.SharedSettings.ProfileName, False, SharedSettings.LoadProfileReportingLevelFlags.All)

        Dim editSettings As New AutoImporter.Settings
        editSettings.LoadProfile(My.Application.SharedSettings.ProfileName, False)

        Dim editToolsSettings As New MyriadPlayout6.Tools.ToolsSharedSettings
        editToolsSettings.LoadProfile(My.Application.SharedSettings.ProfileName, False)

        Dim dlg As New AutoImporter.AutoImporterSettingsWindow(editSharedSettings, editSettings, editToolsSettings) With {
            .Owner = Me
        }

        Dim res As Boolean? = dlg.ShowDialog()
        If res Then
            MessageBox.Show(MyriadDatabaseCore6.My.Resources.ImporterGroupResources.MayNeedToRestartTheAutoImporterText, GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)

            'Copy settings across to current application (though probably not necessary unless future need is found to view the current settings)
            My.Application.AutoImporterSettings = editSettings

            'Make sure Tools settings are re-read
            MyriadPlayout6.Tools.ToolsSharedSettings.Current.LoadProfile(My.Application.SharedSettings.ProfileName, False)
        End If
    End Sub

    ''' <summary>
    ''' Clearing InitialDatabase and saving the profile only take effect at the next start, which
    ''' the message that follows tells the user.
    ''' </summary>
    Private Sub ChangeDatabaseMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles ChangeDatabaseMenuItem.Click
        Dim msg = MyriadDatabaseCore6.My.Resources.ImporterGroupResources.ChangeWhichMyriadDatabaseAutoImporterIsUsingPromptText
        If MessageBox.Show(String.Format(msg, Environment.NewLine), GetApplicationTitle, MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.No Then Exit Sub

        My.Application.AutoImporterSettings.InitialDatabase = ""
        My.Application.AutoImporterSettings.SaveProfile()

        MessageBox.Show(MyriadDatabaseCore6.My.Resources.ImporterGroupResources.NeedToRestartAutoImporterToChooseDatabaseText, GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    ''' <summary>
    ''' The prompt appears only when no exit is already in progress. Answering No sets Cancel, and
    ''' the window stays open.
    ''' </summary>
    Friend Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        'Even though the user has selected exit, don't want to confirm close if the request has come from the currently logged out SysOp or Application.Exit
        If Not My.Application.ExitInProgress Then
            Dim msg = Localisation.My.Resources.GeneralResources.CloseApplicationPromptText
            If TopMostMessageBox.Show(String.Format(msg, My.Application.Info.ProductName), GetApplicationTitle, MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.No Then
                e.Cancel = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Disposes the tray icon, then starts shutdown unless ExitInProgress is already set. This way
    ''' a user-initiated close still shuts the application down, and an exit already under way is
    ''' not started twice.
    ''' </summary>
    Private Async Sub MainWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        'Clean up System Tray Icon resource
        Me.SystemTrayIcon?.Dispose()
        If Not My.Application.ExitInProgress Then
            Await My.Application.ShutdownApplicationAsync(Application.ExitCodesEnum.Ok, False)
        End If
    End Sub

    Private Sub MediaWallBrowserMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles MediaWallBrowserMenuItem.Click
        DbCoreUIShared.ShowSharedMediaBrowser(My.Application.MyriadDatabase, MediaBrowserStartingMode.Launch, Nothing, Me, MenuTotalsToTurnOff.None, MediaContentTypesEnum.mctAll)
    End Sub

#End Region

#Region "Groups Sorting"

    Private _SortGroupsAlphabetically As Boolean
    ''' <summary>
    ''' The early exit stops a repeated value from saving or re-sorting. A real change is saved to
    ''' user settings (save failures are ignored), then sorting is reapplied and the change is
    ''' raised.
    ''' </summary>
    Public Property SortGroupsAlphabetically As Boolean
        Get
            Return Me._SortGroupsAlphabetically
        End Get
        Set(value As Boolean)
            If Me._SortGroupsAlphabetically.Equals(value) Then Exit Property
            Me._SortGroupsAlphabetically = value
            My.Settings.SortGroupsAlphabetically = Me._SortGroupsAlphabetically
            Try
                My.Settings.Save()
            Catch ex As Exception
                'Failed to save setting
            End Try
            Me.UpdateViewSorting()
            Me.NotifyPropertyChanged("SortGroupsAlphabetically")
        End Set
    End Property

    Private _GroupByItemType As Boolean
    ''' <summary>
    ''' Same save, re-sort and notify sequence as SortGroupsAlphabetically.
    ''' </summary>
    Public Property GroupByItemType As Boolean
        Get
            Return Me._GroupByItemType
        End Get
        Set(value As Boolean)
            If Me._GroupByItemType.Equals(value) Then Exit Property
            Me._GroupByItemType = value
            My.Settings.GroupByItemType = Me._GroupByItemType
            Try
                My.Settings.Save()
            Catch ex As Exception
                'Failed to save setting
            End Try
            Me.UpdateViewSorting()
            Me.NotifyPropertyChanged("GroupByItemType")
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the sort on the default view of the groups list. With both options on, groups sort
    ''' by Settings.DestinationMediaItemType first and by GroupName within each type; with both off,
    ''' the source order stands. Exceptions are swallowed.
    ''' </summary>
    Private Sub UpdateViewSorting()
        'Show/Hide item type grouping and sorting
        Try
            Dim view As CollectionView = DirectCast(CollectionViewSource.GetDefaultView(Me.GroupsListBox.ItemsSource), CollectionView)
            view.SortDescriptions.Clear()
            If Me._GroupByItemType Then _
                view.SortDescriptions.Add(New SortDescription("Settings.DestinationMediaItemType", ListSortDirection.Ascending))
            If Me._SortGroupsAlphabetically Then _
                view.SortDescriptions.Add(New SortDescription("GroupName", ListSortDirection.Ascending))
        Catch ex As Exception
            'Unable to sort
        End Try

    End Sub

    ''' <summary>
    ''' Sets IsCollapsed on each group the engine holds. Expand does the reverse.
    ''' </summary>
    Private Sub CollapseAllImportersMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles CollapseAllImportersMenuItem.Click
        For Each item In Me.ImporterEngine.Groups
            item.Settings.IsCollapsed = True
        Next
    End Sub

    Private Sub ExpandAllImportersMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles ExpandAllImportersMenuItem.Click
        For Each item In Me.ImporterEngine.Groups
            item.Settings.IsCollapsed = False
        Next
    End Sub

    ''' <summary>
    ''' Sets IsEnabled on each engine group. Stop All does the reverse.
    ''' </summary>
    Private Sub StartAllImportersMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles StartAllImportersMenuItem.Click
        For Each item In Me.ImporterEngine.Groups
            item.IsEnabled = True
        Next
    End Sub

    Private Sub StopAllImportersMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles StopAllImportersMenuItem.Click
        For Each item In Me.ImporterEngine.Groups
            item.IsEnabled = False
        Next
    End Sub


#End Region

    ''' <summary>
    ''' Creates a default group, gives it a unique name and lets the wizard fill in the rest.
    ''' Nothing is stored unless the wizard returns True.
    ''' </summary>
    Private Async Sub AddNewImporterMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles AddNewImporterMenuItem.Click
        'Create importer with default settings
        Dim newImporterGroup As ImporterGroup = My.Application.MyriadDatabase.ImporterGroupStorage.GetNewImporterGroup()

        newImporterGroup.GroupName = MyriadDatabaseCore6.My.Resources.ImporterGroupResources.MyGroupText
        ' Resolves a name clash by numbering from 2, checking against
        ' AutoImportEngine.Current.Groups. For example, if "G" and "G (2)" exist, "G (2)" is
        ' tried, found taken, and "G (3)" is used.
        If AutoImporter.AutoImportEngine.Current.Groups.FirstOrDefault(Function(g) g.GroupName = newImporterGroup.GroupName) IsNot Nothing Then
            Dim names As IEnumerable(Of String) = AutoImporter.AutoImportEngine.Current.Groups.Select(Function(g) g.GroupName)
            Dim ix As Integer = 2
            Dim baseName As String = newImporterGroup.GroupName
            newImporterGroup.GroupName = String.Format("{0} ({1})", baseName, ix)
            Do While names.Contains(newImporterGroup.GroupName)
                ix += 1
                newImporterGroup.GroupName = String.Format("{0} ({1})", baseName, ix)
            Loop
        End If

        'Update any new or changed attributes
        Await My.Application.MyriadDatabase.CacheAllStationAttributesAsync()

        'Make the user choose the rest of the settings in the Wizard
        Dim frmNewImporterGroup As New ImporterGroupWizardWindow(My.Application.MyriadDatabase) With {.ImporterGroup = newImporterGroup, .Owner = Me}

        Dim dr As Boolean? = frmNewImporterGroup.ShowDialog()
        If dr Then
            'Now add to the Engine
            Me.ImporterEngine.StopWatchingForSettingsChanges()

            Dim writeResult = Await My.Application.MyriadDatabase.ImporterGroupStorage.WriteImporterGroupAsync(newImporterGroup, Nothing)

            If IsSuccess(writeResult)
                ' Unlike the advanced path, no SetupLoggingViewModel call comes before the group
                ' is added.
                Me.ImporterEngine.AddImporterGroup(newImporterGroup)
            ElseIf writeResult?.FailOrExceptionMessage <> "" Then
                MessageBox.Show(writeResult.FailOrExceptionMessage, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
            Await Me.ImporterEngine.StartWatchingForSettingsChangesAsync()
        End If
    End Sub
    ''' <summary>
    ''' Follows the same store-and-add sequence as the wizard path, but uses the full settings
    ''' window and keeps the default name without making it unique.
    ''' </summary>
    Private Async Sub AddNewImporterAdvancedMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles AddNewImporterAdvancedMenuItem.Click
        'Create importer with default settings
        Dim newImporterGroup As ImporterGroup = My.Application.MyriadDatabase.ImporterGroupStorage.GetNewImporterGroup()

        'Update any new or changed attributes
        Await My.Application.MyriadDatabase.CacheAllStationAttributesAsync()

        'Make the user choose the rest of the settings on the settings screen
        Dim frmNewImporterGroup As New GroupSettingsWindow(My.Application.MyriadDatabase) With {.ImporterGroup = newImporterGroup}
        frmNewImporterGroup.Owner = Me

        Dim dr As Boolean? = frmNewImporterGroup.ShowDialog()
        If dr Then
            'Now add to the Engine
            Me.ImporterEngine.StopWatchingForSettingsChanges()

            Dim writeResult = Await My.Application.MyriadDatabase.ImporterGroupStorage.WriteImporterGroupAsync(newImporterGroup, Nothing)

            If IsSuccess(writeResult)
                'Note: loggingviewmodel gets set up on write at moment, may change in future builds but at moment this code is required to set it up
                newImporterGroup.SetupLoggingViewModel()
                Me.ImporterEngine.AddImporterGroup(newImporterGroup)
            ElseIf writeResult?.FailOrExceptionMessage <> "" Then
                MessageBox.Show(writeResult.FailOrExceptionMessage, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
            Await Me.ImporterEngine.StartWatchingForSettingsChangesAsync()
        End If
    End Sub
    ''' <summary>
    ''' Imports a single .aic file. FileNames is filtered for blank entries and only the first
    ''' remaining file is used.
    ''' </summary>
    Private Async Sub ImportImporterMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles ImportImporterMenuItem.Click
        Dim dlg As New OpenFileDialog

        With dlg
            .Filter = "Auto Importer configuration files|*.aic"
            .FilterIndex = 0
            .Title = Localisation.My.Resources.GeneralResources.SelectAFileToImportColonText
            .CheckFileExists = True
            .Multiselect = False
            .DefaultExt = "aic"
            .FileName = ""

            Dim dr As Boolean? = .ShowDialog()
            If Not dr Then Exit Sub

            Dim files = dlg.FileNames.Where(Function(f) Not String.IsNullOrWhiteSpace(f)).ToArray()
            If files.Length <= 0 Then Exit Sub

            'Stop watching for settings changes or cached group won't be updated
            Me.ImporterEngine.StopWatchingForSettingsChanges()

            Dim writeResult = Await My.Application.MyriadDatabase.ImporterGroupStorage.ImportImporterGroupAsync(files.First(), True)

            ' A returned group is added to the engine; otherwise any non-empty failure message is
            ' shown. Watching restarts in either case.
            If writeResult IsNot Nothing AndAlso writeResult.Result IsNot Nothing
                Me.ImporterEngine.AddImporterGroup(writeResult.Result)
            ElseIf writeResult?.FailOrExceptionMessage <> "" Then
                MessageBox.Show(writeResult.FailOrExceptionMessage, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)
            End If

            Await Me.ImporterEngine.StartWatchingForSettingsChangesAsync()
        End With
    End Sub


    Private _CheckForUpdatesCommand As New DelegateCommand(AddressOf CheckForUpdatesAsync)
    Public ReadOnly Property CheckForUpdatesCommand As DelegateCommand
        Get
            Return Me._CheckForUpdatesCommand
        End Get
    End Property

    ''' <summary>
    ''' Beyond recording the usage event, does nothing when SparkleHandler is Nothing. False is
    ''' passed through to CheckForUpdatesAtUserRequest.
    ''' </summary>
    Private Async Sub CheckForUpdatesAsync()
        Me._WindowWatcher.TrackEvent("CheckForUpdates")
        If My.Application.SparkleHandler IsNot Nothing Then Await My.Application.SparkleHandler.CheckForUpdatesAtUserRequest(False)
    End Sub

#Region "Upload/Download"

    ''' <summary>
    ''' VB compares a Nothing string as equal to "", so a Nothing result or message skips the
    ''' warning. When the user cancels the selection, the routine returns 0 and the count message
    ''' still shows 0.
    ''' </summary>
    Private Async Sub UploadImporterGroupsToRemoteStationMenuItem_Click(sender As Object, e As RadRoutedEventArgs) Handles UploadImporterGroupsToRemoteStationMenuItem.Click
        Dim result = Await ReplicateImporterGroupsWithRemoteStationAsync(ReplicationDirectionEnum.Out)

        If result?.FailOrExceptionMessage <> "" Then
            MessageBox.Show(result.FailOrExceptionMessage, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)
        ElseIf Not result Is Nothing AndAlso result.Result >= 0 Then
            MessageBox.Show(String.Format(MyriadDatabaseCore6.My.Resources.ImporterGroupResources.ValueImporterGroupsWereUploadedToRemoteSystemText, result.Result), GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Information)
        End If
    End Sub

    ''' <summary>
    ''' Same handling as the upload, for the inbound direction.
    ''' </summary>
    Private Async Sub DownloadImporterGroupsFromRemoteStationMenuItem_Click(sender As Object, e As RadRoutedEventArgs) Handles DownloadImporterGroupsFromRemoteStationMenuItem.Click
        Dim result = Await ReplicateImporterGroupsWithRemoteStationAsync(ReplicationDirectionEnum.In)

        If result?.FailOrExceptionMessage <> "" Then
            MessageBox.Show(result.FailOrExceptionMessage, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)
        ElseIf Not result Is Nothing AndAlso result.Result >= 0 Then
            MessageBox.Show(String.Format(MyriadDatabaseCore6.My.Resources.ImporterGroupResources.ValueImporterGroupsWereDownloadedFromRemoteSystemText, result.Result), GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Information)
        End If
    End Sub

    ''' <summary>
    ''' Replicate Auto Importer groups with a remote station
    ''' </summary>
    ''' <param name="direction"></param>
    ''' <returns></returns>
    Private Async Function ReplicateImporterGroupsWithRemoteStationAsync(direction As ReplicationDirectionEnum) As Task(Of IntegerResult)
        ' Progress runs as: connect, log in (5), open the database (10), open the station (15),
        ' read remote groups (20), read local groups (30), show the selection dialog, then write
        ' across 50 to 100. Each early failure returns an IntegerResult carrying a message, and
        ' the Finally block disconnects and closes the progress window on every path.
        EnterMethod()
        Dim progress = New ProgressClass(MyriadDatabaseCore6.My.Resources.DatabaseResources.ConnectingToRemoteStationEllipsisText)
        ' This token is passed to ConnectAsync together with a 30-second timeout.
        progress.CancellationTokenSource = New CancellationTokenSource
        Dim progressWindow As New Common6.UI.ProgressBarWindow(progress) With {.Owner = Me}
        progressWindow.Show()
        Dim remoteClientConnection As ResClient = New ResClient(MyriadCore6.Connections.ClientApplicationTypeEnum.MyriadAutoImporter)

        Try
            'Connect to remote station
            Dim db = My.Application.MyriadDatabase
            ' The user picks a stored replication connection. Nothing returns a count of 0 with no
            ' message, while profile-based connections are refused with a message.
            Dim connection = Await DbCoreUIShared.SelectRemoteDatabaseReplicationConnection(Me, db, SelectRemoteDatabaseWindow.SelectRemoteDatabaseParams.RemoteDatabaseDisplayModeEnum.MediaConnection)
            If connection Is Nothing Then
                Dim m = "Failed to read replication details from Database"
                Append(m)
                Return New IntegerResult(0)
            ElseIf connection.ConnectByProfile Then
                Dim m = "ConnectByProfile connections not supported"
                Append(m)
                Return New IntegerResult With {.FailMessage = MyriadDatabaseCore6.My.Resources.ImporterGroupResources.CanOnlyReplicateAutoImporterGroupsViaRESProfileConnectionsNotSupportedText}
            End If

            Dim remoteAddress As String = connection.GetComputerAddressAndPort()

            'Do the connection here
            With remoteClientConnection
                .AutoLogin = True
                .AuthenticationUsername = connection.Username
                .AuthenticationPassword = connection.Password

                ' Any result other than OK disconnects and returns a message naming the address,
                ' the result's description and the failure text.
                Dim connectResult = Await remoteClientConnection.ConnectAsync(remoteAddress, TimeSpan.FromSeconds(30), progress.CancellationTokenSource.Token, False)

                If connectResult.Result <> ConnectResultEnum.OK Then
                    Await remoteClientConnection.DisconnectAsync()
                    Dim m = String.Format(MyriadDatabaseCore6.My.Resources.ReplicationResources.CouldNotConnectToRemoteAddressErrorText, remoteAddress, EnumDescription(connectResult.Result), connectResult.FailOrExceptionMessage)
                    Append(m)
                    Return New IntegerResult With {.FailMessage = m}
                End If

                'Fetch current user
                progress.CurrentActionProgress = 5
                progress.CurrentActionCaption = Localisation.My.Resources.GeneralResources.ConnectedLoggingInEllipsisText
                Dim userResult = Await .GetCurrentMyriadUserAsync()

                ' The user must have readable permissions with General.CanSyncRead set; otherwise
                ' the connection is dropped and a message is returned.
                If userResult?.Result?.MyriadPermissions Is Nothing Then
                    Await remoteClientConnection.DisconnectAsync()
                    Dim m = String.Format(MyriadDatabaseCore6.My.Resources.OCPResources.CouldNotReadSecurityPermissionsFromRemoteDatabaseErrorText, connectResult.FailOrExceptionMessage)
                    Append(m)
                    Return New IntegerResult With {.FailMessage = m}
                ElseIf Not userResult.Result.MyriadPermissions.General.CanSyncRead Then
                    Await remoteClientConnection.DisconnectAsync()
                    Dim m = MyriadDatabaseCore6.My.Resources.OCPResources.UserDoesNotHavePermissionToSynchroniseDataErrorText
                    Append(m)
                    Return New IntegerResult With {.FailMessage = m}
                End If


                'Open database
                progress.CurrentActionProgress = 10
                progress.CurrentActionCaption = MyriadDatabaseCore6.My.Resources.DatabaseResources.OpeningRemoteStationEllipsisText

                Dim openResult = Await .OpenDatabaseAsync
                If Not IsSuccess(openResult) Then
                    Await remoteClientConnection.DisconnectAsync()
                    Dim m = openResult?.FailOrExceptionMessage
                    Append(m)
                    Return New IntegerResult(openResult)
                End If

                'Open a specific station to read station ID
                Dim remoteStationId As Integer = 0
                progress.CurrentActionProgress = 15
                ' remoteStationId starts at 0, and that variable is passed both to
                ' OpenStationAsync and to ReadStationEnablerCodeInfoAsync.
                Dim stationResult = Await .OpenStationAsync(remoteStationId)
                If Not IsSuccess(stationResult) Then
                    Await remoteClientConnection.DisconnectAsync()
                    Dim m = stationResult?.FailOrExceptionMessage
                    Append(m)
                    Return New IntegerResult(stationResult)
                End If

                ' The enabler info is kept for the telemetry at the end, which reads its
                ' cloud-subscription flag.
                Dim readStationEnablerCodeResult = Await .ReadStationEnablerCodeInfoAsync(remoteStationId)
                If readStationEnablerCodeResult?.Result Is Nothing Then
                    Await remoteClientConnection.DisconnectAsync()
                    Dim m = readStationEnablerCodeResult?.FailOrExceptionMessage
                    Append(m)
                    Return New IntegerResult(readStationEnablerCodeResult)
                End If

                'Check version of remote system
                If remoteClientConnection.ResApplicationVersion.GetAssemblyVersion < New Version(6, 7, 25001) Then
                    ' Reached when the remote application's assembly version is below 6.7.25001.
                    ' Unlike the earlier checks, this return leaves disconnecting to the Finally
                    ' block.
                    Dim m = String.Format(MyriadDatabaseCore6.My.Resources.ImporterGroupResources.RESMustBeRunningV671OrHigherToEnableAutoImporterReplicationText, remoteClientConnection.ResApplicationVersion.InformationVersion)
                    Append(m)
                    Return New IntegerResult With {.FailMessage = m}
                End If

                progress.CurrentActionProgress = 20
                progress.CurrentActionCaption = MyriadDatabaseCore6.My.Resources.ImporterGroupResources.ReadingRemoteImporterGroupsEllipsisText

                Dim remoteItemsResult = Await .ReadImporterGroupInfosAsync(Nothing)

                ' A non-empty failure message from either list read aborts the run. The read
                ' result is wrapped so its message reaches the caller.
                If remoteItemsResult?.FailOrExceptionMessage <> "" Then
                    Append(remoteItemsResult?.FailOrExceptionMessage)
                    Return New IntegerResult(remoteItemsResult)
                End If

                'Get list of local items
                progress.CurrentActionProgress = 30
                progress.CurrentActionCaption = MyriadDatabaseCore6.My.Resources.ImporterGroupResources.ReadingLocalImporterGroupsEllipsisText
                Dim localItemsResult = Await db.ImporterGroupStorage.ReadImporterGroupInfosAsync(Nothing)

                If localItemsResult?.FailOrExceptionMessage <> "" Then
                    Append(localItemsResult?.FailOrExceptionMessage)
                    Return New IntegerResult(localItemsResult)
                End If

                'Now need to compare the lists (we will compare GUIDs not names)
                Dim items = New List(Of SelectableReplicableItem)

                ' Groups are matched by Guid and classed by the LastModifiedUtc of the side being
                ' sent. Outbound, a local group absent remotely becomes Clone (preselected), a
                ' newer one becomes Update (preselected), an older one becomes UpdateConflict (not
                ' preselected) and an equal one becomes None.
                If direction = MyriadCore6.Connections.ReplicationDirectionEnum.Out Then
                    For Each item As ImporterGroupInfo In localItemsResult.Result
                        Dim remoteItem = remoteItemsResult.Result.FirstOrDefault(Function(i) i.Guid = item.Guid)
                        If remoteItem Is Nothing Then
                            items.Add(New SelectableReplicableItem(item, True, ReplicationModeEnum.Clone))
                        ElseIf item.LastModifiedUtc > remoteItem.LastModifiedUtc Then
                            items.Add(New SelectableReplicableItem(item, True, ReplicationModeEnum.Update))
                        ElseIf item.LastModifiedUtc < remoteItem.LastModifiedUtc Then
                            items.Add(New SelectableReplicableItem(item, False, ReplicationModeEnum.UpdateConflict))
                        Else
                            items.Add(New SelectableReplicableItem(item, False, ReplicationModeEnum.None))
                        End If
                    Next
                Else
                    ' Inbound mirrors this with the remote groups as the source, except that a
                    ' remote group older than the local one is marked Conflict.
                    For Each item As ImporterGroupInfo In remoteItemsResult.Result
                        Dim localItem = localItemsResult.Result.FirstOrDefault(Function(i) i.Guid = item.Guid)
                        If localItem Is Nothing Then
                            items.Add(New SelectableReplicableItem(item, True, ReplicationModeEnum.Clone))
                        ElseIf item.LastModifiedUtc > localItem.LastModifiedUtc Then
                            items.Add(New SelectableReplicableItem(item, True, ReplicationModeEnum.Update))
                        ElseIf item.LastModifiedUtc < localItem.LastModifiedUtc Then
                            items.Add(New SelectableReplicableItem(item, False, ReplicationModeEnum.Conflict))
                        Else
                            items.Add(New SelectableReplicableItem(item, False, ReplicationModeEnum.None))
                        End If
                    Next
                End If

                ' The progress window is hidden while the selection dialog is open and shown again
                ' only if the user confirms. Cancelling skips the writes and returns a count of 0.
                progressWindow.Visibility = Visibility.Hidden

                'Ready for replication
                Dim win As New ReplicateItemsWindow() With {.Owner = Me}
                win.SourceItems = items
                win.ReplicationDirection = direction
                Me.Focus()
                Dim count As Integer = 0
                Dim dr As Boolean? = win.ShowDialog()
                If dr Then
                    progressWindow.Visibility = Visibility.Visible
                    Dim selected = items.Where(Function(replicableItem) replicableItem.IsSelected).ToList()

                    For Each selectedItem In selected
                        ' Progress is spread over 50 to 100 by list position. For example, with 4
                        ' selected, the third item (index 2) gives 50 + 2 / 4 * 50 = 75; VB's /
                        ' divides as floating point, so the fraction is not truncated.
                        progress.CurrentActionProgress = 50 + selected.IndexOf(selectedItem) / selected.Count * 50
                        progress.CurrentActionCaption = String.Format(MyriadDatabaseCore6.My.Resources.ImporterGroupResources.WritingImporterGroupValueText, selectedItem.Item.Name)
                        If direction = ReplicationDirectionEnum.Out Then
                            ' Outbound reads the full local group, then takes the remote Reference
                            ' for the same Guid, or 0 if none matches, before writing with
                            ' PreserveLastModifiedDate. Only a positive write result is counted,
                            ' and a group that can no longer be read is skipped.
                            Dim localItem = (Await My.Application.MyriadDatabase.ImporterGroupStorage.ReadImporterGroupAsync(selectedItem.Item.Reference, True, True))
                            If localItem Is Nothing Then
                                Continue For
                            End If
                            Dim remoteItem As ImporterGroupInfo = remoteItemsResult.Result.FirstOrDefault(Function(i) i.Guid = selectedItem.Item.Guid)
                            If remoteItem IsNot Nothing Then
                                localItem.Reference = remoteItem.Reference
                            Else
                                localItem.Reference = 0
                            End If
                            Dim writeParams As New WriteImporterGroupParams With {.PreserveLastModifiedDate = True}
                            Dim writeResult = Await remoteClientConnection.WriteImporterGroupAsync(localItem, writeParams)
                            If writeResult IsNot Nothing AndAlso writeResult.Result > 0 Then
                                'Count the number of successful replications.
                                'The number returned may be higher than this due to the writing of child settings, but we'll keep it simple
                                count += 1
                            End If
                        Else
                            ' Inbound reads the full remote group, swaps its Reference for the
                            ' local one with the same Guid (or 0), and writes it to local storage.
                            ' A failure with a message is shown per item and not counted; the
                            ' engine's group list is not touched here.
                            Dim remoteItemResult = Await remoteClientConnection.ReadImporterGroupAsync(selectedItem.Item.Reference)
                            Dim remoteItem As ImporterGroup = remoteItemResult?.Result
                            If remoteItem Is Nothing Then
                                Continue For
                            End If
                            Dim localItem = localItemsResult.Result.FirstOrDefault(Function(i) i.Guid = selectedItem.Item.Guid)
                            If localItem IsNot Nothing Then
                                remoteItem.Reference = localItem.Reference
                            Else
                                remoteItem.Reference = 0
                            End If
                            Dim writeParams As New WriteImporterGroupParams With {.PreserveLastModifiedDate = True}
                            Dim writeResult = Await My.Application.MyriadDatabase.ImporterGroupStorage.WriteImporterGroupAsync(remoteItem, writeParams)
                            If writeResult?.FailOrExceptionMessage <> "" Then
                                MessageBox.Show(writeResult.FailOrExceptionMessage, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Warning)
                            ElseIf writeResult IsNot Nothing AndAlso IsSuccess(writeResult) Then
                                'Count the number of successful replications.
                                'The number returned may be higher than this due to the writing of child settings, but we'll keep it simple
                                count += 1
                            End If
                        End If
                    Next
                    'Log to insight
                    Dim customValues As New Dictionary(Of String, String)
                    ' Telemetry records the direction, whether the remote station is a cloud
                    ' subscription, and the success count.
                    Dim customMetrics As New Dictionary(Of String, Double)
                    customValues("Direction") = direction.ToString()
                    customValues("RemoteIsCloudStation") = readStationEnablerCodeResult.Result.IsMyriadCloudSubscription.ToString()
                    customMetrics("Count") = count.ToString()
                    _WindowWatcher.TrackEvent("ReplicatedOutputs", customValues, customMetrics)

                    progress.CurrentActionProgress = 100
                    progress.SetFinished()
                End If

                Return New IntegerResult(count)
            End With
        Catch ex As Exception
            ' Any exception is reported and returned as a failed result carrying both the message
            ' and the exception.
            Dim m = ReportError(MyriadDatabaseCore6.My.Resources.DatabaseResources.CommunicatingWithTheRemoteStationErrorText, ex, True, False)
            Return New IntegerResult(m, ex)
        Finally
            'Close remote connection
            Try
                ' Runs on every path, including those that already disconnected; errors here are
                ' ignored.
                If remoteClientConnection IsNot Nothing Then remoteClientConnection.DisconnectAsync()
            Catch ex As Exception
                'Failed to disconnect
            End Try

            'Close the progress window
            Try
                ' Closes the progress window on every path, including after SetFinished on a
                ' completed run.
                progressWindow.Close()
            Catch ex As Exception
                'Didn't close. Not an issue as next code exits
            End Try

            ExitMethod()
        End Try
    End Function
#End Region

End Class
