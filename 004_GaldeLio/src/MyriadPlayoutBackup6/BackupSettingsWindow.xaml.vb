' Lets the user edit a PlayoutBackupSettings profile: its backup destinations (file systems), the
' media sync items to back up, the source folder for transferring database backups and the
' notification recipients. Destinations are changed directly in Settings.FileSystems, with each
' add or edit going through a FileSystemWindow dialog. Sync items are edited as
' MediaSyncItemsViewModel wrappers in SyncItems and are only copied back into
' Settings.MediaSyncItems when OK is pressed. Prism DelegateCommands drive the buttons, and their
' enabled state is re-evaluated on selection changes, after adds and deletes, and when
' TransferDBBackups changes. Settings must be assigned before the window is used, because the
' commands and the OK handler read it without checking for Nothing.
Imports GaldeLio.Common6
Imports GaldeLio.Common6.UI
Imports GaldeLio.Directory6.UI
Imports GaldeLio.My.Resources
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadDatabaseCore6.Notifications
Imports GaldeLio.MyriadMediaEngineCore6
Imports GaldeLio.MyriadMediaEngineCore6.UI
Imports GaldeLio.MyriadPlayoutCore6
Imports GaldeLio.MyriadSyncCore6
Imports GaldeLio.MyriadSyncCore6.Ui
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports Prism.Commands
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Input

Namespace MyriadPlayoutBackup6
''' <summary>
''' Window code-behind that is also its own binding source, raising PropertyChanged for Settings and
''' SyncItems so that replacing either object refreshes the bindings.
''' </summary>
Public Class BackupSettingsWindow
    Implements INotifyPropertyChanged

    'INotifyPropertyChanged Implementation
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Protected Friend Sub NotifyPropertyChanged(ByVal propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

    ''' <summary>
    ''' Declared WithEvents so that assigning a new Settings object moves the
    ''' _Settings_PropertyChanged handler from the old object to the new one.
    ''' </summary>
    Private WithEvents _Settings As PlayoutBackupSettings
    Public Property Settings As PlayoutBackupSettings
        Get
            Return _Settings
        End Get
        Set(value As PlayoutBackupSettings)
            ' When no settings are held yet, the block always runs, even for Nothing. Otherwise it
            ' runs only when the new object is not Equal to the current one.
            If _Settings Is Nothing OrElse _Settings.Equals(value) = False Then

                'Set the new value
                _Settings = value

                If _Settings Is Nothing Then
                    SyncItems.Clear()
                Else
                    ' Wraps each stored sync item in a view model. The new collection replaces
                    ' SyncItems through its setter, which raises SyncItems so that the list view
                    ' rebinds.
                    SyncItems = New ObjectModel.ObservableCollection(Of MediaSyncItemsViewModel)(From i In _Settings.MediaSyncItems Select New MediaSyncItemsViewModel With {.Model = i})
                End If

                'Raise property changed for the settings
                NotifyPropertyChanged("Settings")

                'Force BrowseForTransferDBBackupsPathCommand can execute
                BrowseForTransferDBBackupsPathCommand.RaiseCanExecuteChanged()
            End If
        End Set
    End Property

    'Add File System Command
    Private _AddFileSystemCommand As New DelegateCommand(AddressOf AddFileSystem, AddressOf CanAddFileSystem)
    Public ReadOnly Property AddFileSystemCommand As DelegateCommand
        Get
            Return _AddFileSystemCommand
        End Get
    End Property
    Private Function CanAddFileSystem() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Configures a new destination in a FileSystemWindow, starting from a blank disk file system.
    ''' If the user confirms, it rejects a second DiskDrive or OneDrive destination and optionally
    ''' resets the change tracking. It then adds the destination in sorted order and selects it. The
    ''' window is passed True here and False in EditFileSystem.
    ''' </summary>
    Private Sub AddFileSystem()
        'Enter the file system so it can be configured
        Dim allowedFileSystems As New List(Of FileSystem.FileSystemTypeEnum)
        allowedFileSystems.Add(FileSystem.FileSystemTypeEnum.FTP)
        allowedFileSystems.Add(FileSystem.FileSystemTypeEnum.DiskDrive)
        allowedFileSystems.Add(FileSystem.FileSystemTypeEnum.OneDrive)
        allowedFileSystems.Add(FileSystem.FileSystemTypeEnum.Dropbox)
        Dim addWindow As New FileSystemWindow(New DiskFileSystem With {.Settings = New DiskFileSystemSettings}, allowedFileSystems, Settings, True) With {.Owner = Me}
        If addWindow.ShowDialog() Then

            'Only 1 file system of these types can be added at the moment
            Dim existingFileSystem = Settings.FileSystems.Where(Function(fs) fs.FileSystemType = addWindow.FileSystem.FileSystemType).FirstOrDefault
            ' Only DiskDrive and OneDrive are limited to one destination each; FTP and Dropbox
            ' can be added repeatedly. Exiting here discards everything configured in
            ' the add dialog.
            If existingFileSystem IsNot Nothing Then
                Select Case existingFileSystem.FileSystemType
                    Case FileSystem.FileSystemTypeEnum.DiskDrive, FileSystem.FileSystemTypeEnum.OneDrive
                        MessageBox.Show(String.Format(GeneralResources.YouCannotAddAnotherBackupDestinationText, addWindow.FileSystem.Name), GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
                        Exit Sub
                End Select
            End If

            'Optionally force everything to be re-synced by clearing the changed and deleted media information
            Dim infoText1 As String = MyriadDatabaseCore6.My.Resources.BackupResources.AddFileSystemInfo1Text
            Dim infoText2 As String = MyriadDatabaseCore6.My.Resources.BackupResources.AddFileSystemInfo2Text
            Dim infoText3 As String = MyriadDatabaseCore6.My.Resources.BackupResources.AddFileSystemInfo3Text
            Dim infoText4 As String = MyriadDatabaseCore6.My.Resources.BackupResources.AddFileSystemInfo4Text
            ' The four resource texts are joined with blank lines between them, and No is the
            ' default button, so pressing Enter keeps the existing changed and deleted media
            ' information.
            If MessageBox.Show(String.Format("{1}{0}{0}{2}{0}{0}{3}{0}{0}{4}", vbLf, infoText1, infoText2, infoText3, infoText4), GetApplicationTitle, MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.Yes Then BackupAppContext.Current.BackupEngine.MyriadDatabase.Media.RemoveChangedAndDeletedMediaItemInformation()

            'Add the file system
            Dim newFileSystemsList = Settings.FileSystems.ToList
            newFileSystemsList.Add(addWindow.FileSystem)
            Settings.FileSystems = New ObjectModel.ObservableCollection(Of FileSystem)(newFileSystemsList.OrderBy(Function(fs) $"{fs.Name} ({fs.Settings.InfoText})"))
            ' Selecting the new entry also fires BackupDestinationsGridView_SelectionChanged, so
            ' the edit and delete buttons become enabled for it.
            BackupDestinationsGridView.SelectedItem = addWindow.FileSystem

            'Make sure that the enabled/disabled controls get enabled etc
            RaiseAllDelegateCommandCanExecutes(Me)
        End If
    End Sub

    'Edit File System Command
    Private _EditFileSystemCommand As New DelegateCommand(AddressOf EditFileSystem, AddressOf CanEditFileSystem)
    Public ReadOnly Property EditFileSystemCommand As DelegateCommand
        Get
            Return _EditFileSystemCommand
        End Get
    End Property
    Private Function CanEditFileSystem() As Boolean
        Return (BackupDestinationsGridView?.SelectedItem Is Nothing = False)
    End Function
    ''' <summary>
    ''' Async Sub, so exceptions thrown by CloseAsync after the dialog are not observed by the
    ''' caller. The edit works on a JSON copy of the selected destination, so cancelling the dialog
    ''' leaves the stored one untouched.
    ''' </summary>
    Private Async Sub EditFileSystem()
        ' The destination to replace is the one selected now, not after the awaits below.
        Dim selectedFileSystem As Object = BackupDestinationsGridView.SelectedItem
        'Allowed file systems
        Dim allowedFileSystems As New List(Of FileSystem.FileSystemTypeEnum)
        allowedFileSystems.Add(FileSystem.FileSystemTypeEnum.FTP)
        allowedFileSystems.Add(FileSystem.FileSystemTypeEnum.DiskDrive)
        allowedFileSystems.Add(FileSystem.FileSystemTypeEnum.OneDrive)
        allowedFileSystems.Add(FileSystem.FileSystemTypeEnum.Dropbox)

        'Take a copy of the selected file system
        Dim jsonSettings As New JsonSerializerSettings With {.TypeNameHandling = TypeNameHandling.All}
        Dim copyOfSelectedFileSystem = JsonConvert.SerializeObject(selectedFileSystem, jsonSettings)
        Dim fileSystemToEdit As FileSystem = JsonConvert.DeserializeObject(copyOfSelectedFileSystem, jsonSettings)

        'Open OneDrive so that its token is refreshed before editing
        Select Case fileSystemToEdit.FileSystemType
            Case FileSystem.FileSystemTypeEnum.OneDrive
                Dim oneDriveFileSystem = CType(fileSystemToEdit, OneDriveAppFileSystem)
                ' Failures while opening or refreshing the OneDrive token are swallowed, so the
                ' edit dialog still opens even when the account can't be reached.
                Try
                    Await oneDriveFileSystem.OpenAsync(fileSystemToEdit.Settings, BackupAppContext.Current.BackupEngine.Settings)
                Catch ex As Exception
                End Try
                Try
                    Await oneDriveFileSystem.RefreshTokenAsync(True)
                Catch ex As Exception
                End Try
            ' The other destination types need no preparation before editing.
            Case FileSystem.FileSystemTypeEnum.DiskDrive
            Case FileSystem.FileSystemTypeEnum.FTP
            Case FileSystem.FileSystemTypeEnum.Dropbox
        End Select

        'Allow editing of this instance
        Dim editWindow As New FileSystemWindow(fileSystemToEdit, allowedFileSystems, Settings, False) With {.Owner = Me}
        If editWindow.ShowDialog() Then
            'Close the file system if it is not enabled
            If editWindow.FileSystem.Settings.IsEnabled = False Then
                Await editWindow.FileSystem.CloseAsync
            End If

            'Replace the file system in settings with the one edited
            If Settings.FileSystems.Contains(CType(selectedFileSystem, FileSystem)) Then
                ' Inserting at the original's index pushes the original one place down, and
                ' removing it then leaves the edited copy in its position. For example, editing B
                ' in [A,B,C] gives [A,B',B,C] and then [A,B',C].
                Settings.FileSystems.Insert(Settings.FileSystems.IndexOf(CType(selectedFileSystem, FileSystem)), editWindow.FileSystem)
                Settings.FileSystems.Remove(CType(selectedFileSystem, FileSystem))
            End If
        End If
    End Sub

    'Delete File System Command
    Private _DeleteFileSystemCommand As New DelegateCommand(AddressOf DeleteFileSystem, AddressOf CanDeleteFileSystem)
    Public ReadOnly Property DeleteFileSystemCommand As DelegateCommand
        Get
            Return _DeleteFileSystemCommand
        End Get
    End Property
    ''' <summary>
    ''' Removes the selected destination after confirmation. The prompt text is given the
    ''' destination name and a line feed as its format arguments.
    ''' </summary>
    Private Sub DeleteFileSystem()
        Dim selectedFileSystem As FileSystem = BackupDestinationsGridView.SelectedItem
        If selectedFileSystem Is Nothing = False Then

            'Show confirm and delete the file system
            If MessageBox.Show(String.Format(MyriadDatabaseCore6.My.Resources.BackupResources.DeleteBackupDestinationPromptText, selectedFileSystem.Name, vbLf), GetApplicationTitle, MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                Settings.FileSystems.Remove(selectedFileSystem)
                ' After the removal nothing is selected, so the edit and delete buttons must be
                ' disabled again.
                RaiseAllDelegateCommandCanExecutes(Me)
            End If
        End If
    End Sub
    Private Function CanDeleteFileSystem() As Boolean
        Return (BackupDestinationsGridView?.SelectedItem Is Nothing = False)
    End Function

    'Browse for source path for transfer of DB backups
    Private _BrowseForTransferDBBackupsPathCommand As New DelegateCommand(AddressOf BrowseForTransferDBBackupsPath, AddressOf CanBrowseForTransferDBBackupsPath)
    Public ReadOnly Property BrowseForTransferDBBackupsPathCommand As DelegateCommand
        Get
            Return _BrowseForTransferDBBackupsPathCommand
        End Get
    End Property
    Private Function CanBrowseForTransferDBBackupsPath() As Boolean
        ' The folder button follows the Transfer database backups check box;
        ' _Settings_PropertyChanged re-evaluates it when that box changes.
        Return Settings IsNot Nothing AndAlso Settings.TransferDBBackups
    End Function
    Private Sub BrowseForTransferDBBackupsPath()
        Dim folder As String = BrowseForFolder.ShowDialog(Me, MyriadDatabaseCore6.My.Resources.BackupResources.SelectSourceFolderOfDatabaseBackupsText, Settings.TransferDBBackupsSourcePath)
        ' VB compares Nothing as an empty string, so a cancelled folder dialog (Nothing or "")
        ' keeps the existing source path.
        If folder > "" Then
            Settings.TransferDBBackupsSourcePath = folder
        End If
    End Sub

    Public ReadOnly Property TransferDBBackupsInfo As String
        Get
            Return MyriadDatabaseCore6.My.Resources.BackupResources.CopyDatabaseBackupsToCloudAccountText
        End Get
    End Property

    ''' <summary>
    ''' Setting Language from the thread's culture makes WPF bindings format numbers and dates with
    ''' the user's culture, instead of the WPF default of en-US.
    ''' </summary>
    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        'Set the culture
        Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Threading.Thread.CurrentThread.CurrentCulture.Name)

        'Remove the control box
        RemoveWindowControlBoxes(Me)
    End Sub

    'Sync items
    Private _SyncItems As New ObjectModel.ObservableCollection(Of MediaSyncItemsViewModel)
    Public Property SyncItems As ObjectModel.ObservableCollection(Of MediaSyncItemsViewModel)
        Get
            Return _SyncItems
        End Get
        Set(value As ObjectModel.ObservableCollection(Of MediaSyncItemsViewModel))
            ' As with Settings, the collection is replaced only when it is a different object, and
            ' only a replacement raises SyncItems. Adds and removes are reported by the
            ' ObservableCollection itself.
            If _SyncItems Is Nothing OrElse _SyncItems.Equals(value) = False Then
                'Set the new value
                _SyncItems = value

                'Raise property changed
                NotifyPropertyChanged("SyncItems")
            End If
        End Set
    End Property

    'Add item
    Private _AddSyncItemCommand As New DelegateCommand(AddressOf AddItem)
    Public ReadOnly Property AddSyncItemCommand As DelegateCommand
        Get
            Return _AddSyncItemCommand
        End Get
    End Property
    ''' <summary>
    ''' New items start as a media ID range model. The wrapper is added to SyncItems only if the
    ''' dialog returns True, and it reaches Settings only when OK is pressed.
    ''' </summary>
    Private Sub AddItem()
        'Add a new item
        Dim addItemsWindow As New BackupItemsWindow
        addItemsWindow.Owner = Me
        addItemsWindow.MyriadDatabase = BackupAppContext.Current.BackupEngine.MyriadDatabase
        addItemsWindow.ViewModel = New MediaSyncItemsViewModel With {.Model = New MediaSyncGroupMediaRange}
        If addItemsWindow.ShowDialog Then
            SyncItems.Add(addItemsWindow.ViewModel)
        End If
    End Sub

    'Edit item
    Private _EditSyncItemCommand As New DelegateCommand(AddressOf EditItem, AddressOf CanEditItem)
    Public ReadOnly Property EditSyncItemCommand As DelegateCommand
        Get
            Return _EditSyncItemCommand
        End Get
    End Property
    Private Function CanEditItem() As Boolean
        Return (MediaItemsListView?.SelectedItem Is Nothing = False)
    End Function
    Private Sub EditItem()
        Dim selectedItem As MediaSyncItemsViewModel = TryCast(MediaItemsListView.SelectedItem, MediaSyncItemsViewModel)
        If selectedItem Is Nothing = False Then
            'Edit existing item
            Dim editItemsWindow As New BackupItemsWindow
            editItemsWindow.Owner = Me
            editItemsWindow.MyriadDatabase = BackupAppContext.Current.BackupEngine.MyriadDatabase

            'Reserialize from json so that it is a different instance that we are editing
            Dim reserialized As String = JsonConvert.SerializeObject(selectedItem.Model)
            Dim syncItemType = selectedItem.Model.SyncItemType
            Select Case syncItemType
                Case SyncItemTypesEnum.MediaIdRange
                    Dim model = JsonConvert.DeserializeObject(Of MediaSyncGroupMediaRange)(reserialized)
                    editItemsWindow.ViewModel = New MediaSyncItemsViewModel With {.Model = model}
                Case SyncItemTypesEnum.MediaType
                    Dim model = JsonConvert.DeserializeObject(Of MediaSyncGroupMediaType)(reserialized)
                    editItemsWindow.ViewModel = New MediaSyncItemsViewModel With {.Model = model}
            End Select

            'Open the modal window
            If editItemsWindow.ShowDialog Then
                ' Only on OK is the wrapper's model swapped for the edited copy. The wrapper stays
                ' at the same place in SyncItems.
                selectedItem.Model = editItemsWindow.ViewModel.Model
            End If
        End If
    End Sub

    'Delete item
    Private _DeleteSyncItemCommand As New DelegateCommand(AddressOf DeleteItem, AddressOf CanDeleteItem)
    Public ReadOnly Property DeleteSyncItemCommand As DelegateCommand
        Get
            Return _DeleteSyncItemCommand
        End Get
    End Property
    Private Function CanDeleteItem() As Boolean
        Return CanEditItem()
    End Function
    Private Sub DeleteItem()
        Dim selectedItem As MediaSyncItemsViewModel = TryCast(MediaItemsListView.SelectedItem, MediaSyncItemsViewModel)
        ' AndAlso makes sure the delete prompt is shown only when a sync item is selected.
        If selectedItem Is Nothing = False _
            AndAlso MessageBox.Show(GeneralResources.DoYouWantToDeleteTheSelectedItemPromptText, GetApplicationTitle, MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then

            SyncItems.Remove(selectedItem)
        End If
    End Sub
    ''' <summary>
    ''' Both commands depend on the list selection, so their CanExecute is re-queried whenever it
    ''' changes.
    ''' </summary>
    Private Sub MediaItemsListView_SelectionChanged(sender As Object, e As Telerik.Windows.Controls.SelectionChangeEventArgs) Handles MediaItemsListView.SelectionChanged
        EditSyncItemCommand.RaiseCanExecuteChanged()
        DeleteSyncItemCommand.RaiseCanExecuteChanged()
    End Sub
    Private Sub MediaItemsListView_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles MediaItemsListView.MouseDoubleClick
        If CanEditItem() Then EditItem()
    End Sub

    'Hook the window background when the dark theme is in use
    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        ' OnSourceInitialized runs once the window handle exists, which the background hook for
        ' the dark theme needs.
        MyBase.OnSourceInitialized(e)
        If TelerikMethods.Current.IsDarkTheme Then BackgroundColourManager.HookWindowForBackground(Me)
    End Sub

    'Force update command state for buttons that need re-evaluation
    Private Sub BackupDestinationsGridView_SelectionChanged(sender As Object, e As Telerik.Windows.Controls.SelectionChangeEventArgs) Handles BackupDestinationsGridView.SelectionChanged
        'Make sure that the enabled/disabled controls get enabled etc
        RaiseAllDelegateCommandCanExecutes(Me)
    End Sub

    'Edit on double click
    Private Sub BackupDestinationsGridView_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles BackupDestinationsGridView.MouseDoubleClick
        ' Going through CanExecute means a double click on empty grid space, with nothing
        ' selected, does not open the editor.
        If EditFileSystemCommand.CanExecute Then EditFileSystemCommand.Execute()
    End Sub

    Private Sub _Settings_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _Settings.PropertyChanged
        ' Only TransferDBBackups affects command state. Other property changes on the settings are
        ' ignored here.
        If e.PropertyName = "TransferDBBackups" Then
            'Make sure that the enabled/disabled controls get enabled etc
            RaiseAllDelegateCommandCanExecutes(Me)
        End If
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order, and the first failure shows a warning and leaves the window
    ''' open without saving. Trimming of recipients is applied to Settings even when a later check
    ''' fails.
    ''' </summary>
    Private Async Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        'Preliminary validation
        If Settings.TransferDBBackups AndAlso String.IsNullOrWhiteSpace(Settings.TransferDBBackupsSourcePath) Then
            MessageBox.Show(MyriadDatabaseCore6.My.Resources.BackupResources.ToSyncDatabasesValidSourceFolderMustBeSpecifiedText, GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
            Exit Sub
        ElseIf SyncItems.Count = 0 Then
            MessageBox.Show(MyriadDatabaseCore6.My.Resources.BackupResources.NoMediaItemsHaveBeenSpecifiedText, GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
            Exit Sub
        End If

        'Validate subscriptions
        If Settings.NotificationSubscriptions Is Nothing Then Settings.NotificationSubscriptions = New List(Of Subscription)
        For Each notificationSubscription In Settings.NotificationSubscriptions
            'Remove any whitespace recipients
            notificationSubscription.Recipients.RemoveAll(Function(r) String.IsNullOrWhiteSpace((If(r, "")).Trim))
            notificationSubscription.Recipients = (From r In notificationSubscription.Recipients Select r.Trim).ToList

            ' A non-zero Count converts to True, so subscriptions with no recipients left skip
            ' validation.
            If notificationSubscription.Recipients.Count Then
                For Each recipient In notificationSubscription.Recipients
                    Const AtSignIndex = 0
                    ' The position of the first @ decides the recipient kind: 0 means it starts
                    ' with @ and is rejected, 1 or more means an email address, and -1 (no @)
                    ' means the recipient must use the pushover: prefix.
                    Select Case recipient.IndexOf("@", StringComparison.CurrentCultureIgnoreCase)
                        Case AtSignIndex
                            'A @ sign at the start (a Twitter name) is no longer supported
                            MessageBox.Show(InternetResources.NotificationsTwitterRecipientsAreNoLongerSupportedText, GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
                            Exit Sub
                        Case Is >= 1
                            'This is an email address, so it needs a dot after the @ sign
                            If IsInRange(recipient.IndexOf(".", recipient.IndexOf("@"c) + 1, StringComparison.InvariantCultureIgnoreCase), 1, recipient.Length - 2) = False Then
                                MessageBox.Show(String.Format(InternetResources.NotificationsInvalidEmailAddressesForValueText, EnumDescription(notificationSubscription.NotificationType)), GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
                                Exit Sub
                            End If
                        Case Else
                            'Without an @ sign the recipient must be a Pushover recipient
                            If recipient.StartsWith("pushover:", StringComparison.InvariantCultureIgnoreCase) = False Then
                                MessageBox.Show(String.Format(InternetResources.NotificationsRecipientsMustStartWithText, EnumDescription(notificationSubscription.NotificationType)), GetApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Warning)
                                Exit Sub
                            End If
                    End Select
                Next
            End If
        Next

        'Setup the media we are syncing
        Settings.MediaSyncItems = (From vm In SyncItems Select vm.Model).ToList
        Dim saved As Boolean = Await Settings.SaveProfileAsync(False, True)
        ' Setting DialogResult closes the dialog. When the save reports failure, the window stays
        ' open with the edits in place.
        If saved Then DialogResult = True
    End Sub

End Class
End Namespace
