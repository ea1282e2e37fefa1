' Provides the settings dialog for the remote server and works directly on the RESSettings,
' SharedSettings and ToolsSharedSettings objects passed to its constructor. Commands exposed as
' properties let the user pick databases, browse for the staging folder and processing executable,
' and apply a Stereo Tool preset that builds the processing argument string. The OK handler
' validates the values in a fixed order, probing a changed web port and moving staging files when
' the folder changed. It then saves the three profiles in turn and closes with DialogResult True.
' The port and staging folder captured at construction are how the dialog tells what the user
' changed.
Imports GaldeLio.Common6
Imports GaldeLio.Common6.UI
Imports GaldeLio.MyriadRemote6.Server.My.Resources
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.UI
Imports GaldeLio.MyriadPlayout6.Tools
Imports GaldeLio.MyriadPlayoutCore6
Imports Microsoft.Win32
Imports Prism.Commands
Imports System.ComponentModel
Imports System.IO
Imports System.Net.Sockets
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

Partial Public Class RESSettingsWindow
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Used by the three settings property setters so bindings pick up a replaced settings object.
    ''' </summary>
    Protected Friend Sub NotifyPropertyChanged(propName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
    End Sub

    ''' <summary>
    ''' Shared by the preset command and the OK validation, which both warn when Stereo Tool would
    ''' run without a licence key.
    ''' </summary>
    Private ReadOnly STEREOTOOL_NOKEY_WARN As String = RESStringResources.DoNotUseStereoToolWithNoLicenseWarningText

    ''' <summary>
    ''' Backs ProcessingPresets and is filled once in the constructor, so the list holds only the
    ''' Stereo Tool entry.
    ''' </summary>
    Private ReadOnly _processingPresets As New List(Of ProcessingPreset)
    ''' <summary>
    ''' Compared with the edited port on OK, so the port is probed for availability only when it
    ''' changed.
    ''' </summary>
    Private _OriginalWebControlPort As Integer
    ''' <summary>
    ''' Compared with the edited folder on OK, and any difference makes the dialog move this
    ''' folder's contents to the new one.
    ''' </summary>
    Private _OriginalStagingDirectory As String

    Public Sub New(sharedSettings As SharedSettings, settings As RESSettings, toolsSharedSettings As ToolsSharedSettings)

        ' This call is required by the designer.
        InitializeComponent()

        Me.SharedSettings = sharedSettings
        Me.Settings = settings
        Me.ToolsSharedSettings = toolsSharedSettings
        ' Captured before the user can edit anything in the window, so these hold the values the
        ' dialog started with.
        _OriginalWebControlPort = settings.WebControlPort
        _OriginalStagingDirectory = settings.StagingDirectory

        _processingPresets.Add(New ProcessingPreset With {.DisplayName = "Stereo Tool", .Type = ProcessingPresetEnum.StereoTool})
    End Sub

    ''' <summary>
    ''' The window handle exists from this point, which is when the background hook can be attached
    ''' for the dark theme.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        If TelerikMethods.Current.IsDarkTheme Then
            Common6.UI.BackgroundColourManager.HookWindowForBackground(Me)
        Else
            ' do nothing
        End If
    End Sub


    Private Sub Me_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        HelperWpf.SetFrameworkElementCulture(Me)
    End Sub

    Public ReadOnly Property SelectProcessingPresetCommand As New DelegateCommand(Of ProcessingPreset)(AddressOf SelectProcessingPreset)

    ''' <summary>
    ''' Confirms replacing existing arguments, asks for a licence key, asks for a settings file,
    ''' then writes the built argument string into the settings.
    ''' </summary>
    Private Sub SelectProcessingPreset(preset As ProcessingPreset)
        If preset Is Nothing Then Return

        ' Continues when the arguments are blank or the user answers anything but No. Only an
        ' explicit No on existing arguments leaves them untouched.
        If String.IsNullOrWhiteSpace(Me.Settings.VoiceLinkProcessingArgs) OrElse MessageBox.Show(RESStringResources.RESVTReplaceArgumentsPromptText, GetApplicationTitle(), MessageBoxButton.YesNo, MessageBoxImage.Question) <> MessageBoxResult.No Then
            ' do nothing
        Else
            Exit Sub
        End If

        Select Case preset.Type
            Case ProcessingPresetEnum.StereoTool
                Dim key As String = ""
                Dim sts As String = ""
                ' Repeats until the trimmed key starts with "<" and ends with ">", or until the
                ' input box is cancelled, which clears the key and goes on without one.
                Do
                    If Not GoodInputbox.Show(Me, RESStringResources.WhatIsYourStereoToolLicenseKeyPromptText, key, key, RemoteResources.StereoToolKeyText, Nothing) Then
                        key = ""
                        Exit Do
                    End If
                    ' A null result from the input box becomes an empty string, so the bracket
                    ' checks never see Nothing.
                    key = If(key, "").Trim
                    If key.StartsWith("<") AndAlso key.EndsWith(">") Then Exit Do

                    MessageBox.Show(RESStringResources.StereoToolLicenseKeyMustStartWithText, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Loop
                ' The file prompt runs even without a key. Cancelling it, or choosing a file that
                ' no longer exists, leaves sts empty so no --sts option is added.
                MessageBox.Show(RESStringResources.MustNowSelectStereoToolSettingsFileText, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Information)
                Dim dlg As New OpenFileDialog With {.DefaultExt = ".sts", .Filter = "Stereo Tool settings files (*.sts)|*.sts|All Files (*.*)|*.*", .FileName = "*.sts"}
                ' ShowDialog returns a nullable Boolean, and a Nothing result is treated as False
                ' here.
                If dlg.ShowDialog Then
                    If Not File.Exists(dlg.FileName) Then
                        MessageBox.Show(GeneralResources.FileNotFoundText, GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    Else
                        sts = dlg.FileName
                    End If
                End If
                ' %1 and %2 are the placeholders the OK validation demands. For key <ABC> and file
                ' C:\s.sts the result is "%1" "%2" --key "<ABC>" --sts "C:\s.sts".
                Dim processingArgs As String = """%1"" ""%2"""
                ' String comparison with the empty string, true for any non-empty key.
                If key > "" Then
                    processingArgs = $"{processingArgs} --key ""{key}"""
                End If
                If Not String.IsNullOrWhiteSpace(sts) Then
                    processingArgs = $"{processingArgs} --sts ""{sts}"""
                End If
                Me.Settings.VoiceLinkProcessingArgs = processingArgs
                ' The arguments are saved even without a key, and the user only gets the warning.
                If String.IsNullOrWhiteSpace(key) Then
                    MessageBox.Show(STEREOTOOL_NOKEY_WARN,
                                GetApplicationTitle(),
                                MessageBoxButton.OK,
                                MessageBoxImage.Exclamation)
                End If

        End Select
    End Sub

    Public ReadOnly Property ProcessingPresets As List(Of ProcessingPreset)
        Get
            Return _processingPresets
        End Get
    End Property

    Public ReadOnly Property BrowseStagingDirectoryCommand As New DelegateCommand(AddressOf BrowseStagingDirectory)

    ''' <summary>
    ''' An empty result from the folder dialog leaves the current staging directory unchanged.
    ''' </summary>
    Private Sub BrowseStagingDirectory()
        Dim folder As String
        folder = BrowseForFolder.ShowDialog(Me.Parent, RemoteResources.SelectStagingDirectoryText, Me.Settings.StagingDirectory)
        If folder > "" Then Me.Settings.StagingDirectory = folder
    End Sub

    Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        ' Shared settings are validated first, and any result other than Valid keeps the dialog
        ' open with nothing saved.
        If _SharedSettings IsNot Nothing AndAlso _SharedSettings.ValidateSettings(SharedSettings.LoadProfileReportingLevelFlags.All, False) <> SharedSettings.ValidateSettingsResults.Valid Then Exit Sub

        If Settings IsNot Nothing Then
            With Settings
                ' An empty numeric box reads as 0, which fails the range check of 1 to 65535.
                Dim newWebControlPort As Integer = CInt(Me.WebControlNumeric.Value.GetValueOrDefault)
                If newWebControlPort < 1 OrElse newWebControlPort > UShort.MaxValue Then
                    MessageBox.Show(String.Format(RemoteResources.MyriadAnywherePortNotWithinValidRangeText, ToInvariantString(UShort.MaxValue)),
                        GetApplicationTitle(),
                        MessageBoxButton.OK,
                        MessageBoxImage.Exclamation)
                    Exit Sub
                End If
                ' -999 marks an unchanged port, which the probe skips because it only tests
                ' positive values. For example, changing 8080 to 8081 while 8081 is bound comes
                ' back as -1 and shows the in-use message.
                Dim portToProbe As Integer = -999
                If newWebControlPort <> _OriginalWebControlPort Then
                    portToProbe = newWebControlPort
                End If
                CheckPortsWithListener(portToProbe)
                If portToProbe = -1 Then
                    MessageBox.Show(String.Format(RemoteResources.MyriadAnywherePortValueAlreadyInUseText, newWebControlPort),
                        GetApplicationTitle(),
                        MessageBoxButton.OK,
                        MessageBoxImage.Exclamation)
                    Exit Sub
                End If

                ' Each check below shows a message and returns before any profile is saved. The
                ' staging folder move runs before the processing checks, so a return from those
                ' checks comes after files were moved.
                If String.IsNullOrWhiteSpace(.SingleDatabaseName) Then
                    MessageBox.Show(RemoteResources.MustSelectValidDatabaseToRestrictToText,
                        GetApplicationTitle(),
                        MessageBoxButton.OK,
                        MessageBoxImage.Exclamation)
                    Exit Sub
                End If
                If .UseNewsDatabase AndAlso String.IsNullOrWhiteSpace(.NewsDatabaseName) Then
                    MessageBox.Show(RemoteResources.MustSelectAValidMyriadNewsDatabaseText,
                        GetApplicationTitle(),
                        MessageBoxButton.OK,
                        MessageBoxImage.Exclamation)
                    Exit Sub
                End If
                If String.IsNullOrWhiteSpace(.StagingDirectory) Then
                    MessageBox.Show(RemoteResources.TheStagingDirectoryCannotBeEmptyText,
                        GetApplicationTitle(),
                        MessageBoxButton.OK,
                        MessageBoxImage.Exclamation)
                    Exit Sub
                End If
                ' The folder is treated as changed only when the paths differ ignoring case.
                If Not String.Equals(.StagingDirectory, _OriginalStagingDirectory, StringComparison.InvariantCultureIgnoreCase) Then
                    ' Set just before the move, so the catch can tell a failed move from a failed
                    ' pre-check and pick the matching message.
                    Dim reportedMove As Boolean = False
                    Try
                        Dim sourceDirInfo As DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(_OriginalStagingDirectory)
                        Dim destDirInfo As DirectoryInfo = My.Computer.FileSystem.GetDirectoryInfo(.StagingDirectory)
                        Dim destDriveInfo As DriveInfo = My.Computer.FileSystem.GetDriveInfo(destDirInfo.Root.FullName)
                        ' The destination must be on a fixed drive that is ready, and either
                        ' failure is raised as an IOException caught below.
                        If destDriveInfo.DriveType <> DriveType.Fixed Then
                            Throw New IOException(RemoteResources.StagingDirectoryMustBeAOnAFixedLocalDriveText)
                        End If
                        If Not destDriveInfo.IsReady Then
                            Throw New IOException(String.Format(RemoteResources.StagingDirectoryDriveValueIsNotReadyText, destDriveInfo.RootDirectory))
                        End If
                        ' Total bytes of every file under the old folder, subfolders included.
                        Dim sourceSize As Long = My.Computer.FileSystem.GetFiles(_OriginalStagingDirectory, FileIO.SearchOption.SearchAllSubDirectories, {"*"}).Select(Function(f) New FileInfo(f).Length).Sum()
                        ' Free space is only checked when the two folders have different drive
                        ' roots. Moving 2 GB from C: to D: with 1 GB free fails here, while a move
                        ' within C: skips the check.
                        If Not String.Equals(sourceDirInfo.Root.FullName, destDirInfo.Root.FullName, StringComparison.InvariantCultureIgnoreCase) AndAlso destDriveInfo.AvailableFreeSpace < sourceSize Then
                            Throw New IOException(String.Format(RemoteResources.NewStagingDirectoryNotEnoughFreeSpaceToMoveFilesErrorText, _OriginalStagingDirectory, sourceSize, Settings.StagingDirectory))
                        End If
                        reportedMove = True
                        Using New WaitCursor
                            ' AllDialogs shows the shell progress and error dialogs. A cancel
                            ' there raises an exception that the catch reports as a move error.
                            My.Computer.FileSystem.MoveDirectory(sourceDirInfo.FullName, destDirInfo.FullName, FileIO.UIOption.AllDialogs)
                        End Using
                    Catch ex As Exception
                        If reportedMove Then
                            ReportError(RemoteResources.MovingFilesToTheNewStagingDirectoryErrorText, ex, False)
                        Else
                            ReportError(RemoteResources.ChangingTheStagingDirectoryErrorText, ex, False)
                        End If
                    End Try
                Else
                    ' When the folder is unchanged it is created if missing, and an invalid path
                    ' is reported. Neither case stops the dialog from saving.
                    Select Case CheckDirectoryIsValid(Settings.StagingDirectory, True)
                        Case CheckDirectoryResultsEnum.ValidButMissing
                            ' nothing found, there are'n files to move
                            Try
                                Directory.CreateDirectory(Settings.StagingDirectory)
                            Catch ex As Exception
                                ReportError(RemoteResources.CreatingTheStagingDirectoryErrorText, ex, False)
                            End Try
                        Case CheckDirectoryResultsEnum.InvalidPath
                            ReportError(RemoteResources.CreatingTheStagingDirectoryErrorText, New IOException(RemoteResources.InvalidPathText), False)
                    End Select
                End If


                ' The processing checks apply only when processing is enabled, and each failure
                ' keeps the dialog open.
                If .VoiceLinkProcessingIsEnabled Then
                    If Not File.Exists(.VoiceLinkProcessingFile) Then
                        MessageBox.Show(RemoteResources.EnabledVoiceLinkProcessingSoMustSelectExecutableText,
                            GetApplicationTitle(),
                            MessageBoxButton.OK,
                            MessageBoxImage.Exclamation)
                        Exit Sub
                    End If
                    ' A path ending in stereotool.exe, in any case and ignoring surrounding
                    ' spaces, is rejected with a message asking for the command-line version.
                    If .VoiceLinkProcessingFile.Trim.ToLower.EndsWith("stereotool.exe") Then
                        MessageBox.Show(RemoteResources.ProcessingWithStereoToolMustBeCommandLineVersionParenthesesText,
                            GetApplicationTitle(),
                            MessageBoxButton.OK,
                            MessageBoxImage.Exclamation)
                        Exit Sub
                    End If
                    ' Contains is case-sensitive, so the placeholders must appear exactly as %1
                    ' and %2.
                    If Not .VoiceLinkProcessingArgs.Contains("%1") Then
                        MessageBox.Show(RemoteResources.VoiceLinkProcessingArgsMustContain1ToSpecifyInputText,
                            GetApplicationTitle(),
                            MessageBoxButton.OK,
                            MessageBoxImage.Exclamation)
                        Exit Sub
                    End If
                    If Not .VoiceLinkProcessingArgs.Contains("%2") Then
                        MessageBox.Show(RemoteResources.VoiceLinkProcessingArgsMustContain2ToSpecifyOutputText,
                            GetApplicationTitle(),
                            MessageBoxButton.OK,
                            MessageBoxImage.Exclamation)
                        Exit Sub
                    End If
                    ' After lowercasing, Like needs --key "<...>" somewhere in the arguments. The
                    ' string built by the Stereo Tool preset with a key passes, while one built
                    ' without a key fails here.
                    If .VoiceLinkProcessingFile.ToLower.EndsWith("stereo_tool_cmd.exe") AndAlso Not .VoiceLinkProcessingArgs.ToLower Like "*--key ""<*>""*" Then
                        MessageBox.Show(STEREOTOOL_NOKEY_WARN,
                            GetApplicationTitle(),
                            MessageBoxButton.OK,
                            MessageBoxImage.Exclamation)
                        Exit Sub
                    End If
                End If

                ' Profiles are saved in order: these settings, then shared settings, then tool
                ' settings. A failure stops the sequence, and the earlier saves stay in place.
                If Not .SaveProfile Then Exit Sub
            End With
        End If
        If SharedSettings IsNot Nothing AndAlso Not SharedSettings.SaveProfile() Then
            MessageBox.Show(DatabaseResources.FileLocationsCouldNotBeSavedText,
                GetApplicationTitle(),
                MessageBoxButton.OK,
                MessageBoxImage.Exclamation)
            Exit Sub
        End If
        If Not ToolsSharedSettings.SaveProfile() Then
            MessageBox.Show(DatabaseResources.ToolsSharedSettingsCouldNotBeSavedText,
                           GetApplicationTitle(),
                           MessageBoxButton.OK,
                           MessageBoxImage.Exclamation)
            Exit Sub
        End If
        ' Setting DialogResult closes the modal window and reports success to the caller.
        Me.DialogResult = True
    End Sub

    Public ReadOnly Property BrowseProcessingFileCommand As New DelegateCommand(AddressOf BrowseProcessingFile)

    ''' <summary>
    ''' Fills the processing executable only when the user confirms a file. Cancelling keeps the
    ''' current value.
    ''' </summary>
    Private Sub BrowseProcessingFile()
        Dim dlg As New OpenFileDialog
        Dim initialDirectory As String
        initialDirectory = ""
        dlg.Filter = "Executable files (*.exe,*.bat)|*.exe;*.bat"
        dlg.FilterIndex = 0
        If initialDirectory > "" Then
            If CheckDirectoryIsValid(initialDirectory, True) = CheckDirectoryResultsEnum.Valid Then
                dlg.InitialDirectory = initialDirectory
            End If
        End If
        dlg.Title = RemoteResources.SelectTheFileToRunText
        dlg.CheckFileExists = True
        dlg.Multiselect = False
        dlg.FileName = "*.exe"
        dlg.DefaultExt = "exe"
        ' ShowDialog returns a nullable Boolean, so both False and Nothing count as a cancel.
        If Not dlg.ShowDialog = True Then Exit Sub
        Settings.VoiceLinkProcessingFile = dlg.FileName
    End Sub

    ''' <summary>
    ''' The port is passed ByRef and doubles as the result. A positive port is bound on all
    ''' interfaces and released at once, and a failure to bind sets it to -1. Zero or negative
    ''' values are left untouched.
    ''' </summary>
    Private Sub CheckPortsWithListener(ByRef newWebControlPort As Integer)
        Dim listener As TcpListener = Nothing
        If newWebControlPort > 0 Then
            Try
                listener = New TcpListener(Net.IPAddress.Any, newWebControlPort)
                listener.Start()
            Catch ex As Exception
                newWebControlPort = -1
            Finally
                listener.Stop()
            End Try
        End If
    End Sub

    Private _SharedSettings As SharedSettings
    ''' <summary>
    ''' Declared WithEvents so the PropertyChanged handler follows whichever settings object is
    ''' assigned through the Settings property.
    ''' </summary>
    Private WithEvents _Settings As RESSettings
    Private _ToolsSharedSettings As ToolsSharedSettings

    Public Property SharedSettings As SharedSettings
        Get
            Return _SharedSettings
        End Get
        Set(value As SharedSettings)
            ' The field is only replaced and change raised when it is Nothing or Equals reports a
            ' different value. The other two settings properties follow the same pattern.
            If _SharedSettings Is Nothing OrElse Not _SharedSettings.Equals(value) Then
                _SharedSettings = value
                NotifyPropertyChanged("SharedSettings")
            End If
        End Set
    End Property

    Public Property Settings As RESSettings
        Get
            Return _Settings
        End Get
        Set(value As RESSettings)
            If _Settings Is Nothing OrElse Not _Settings.Equals(value) Then
                _Settings = value
                NotifyPropertyChanged("Settings")
            End If
        End Set
    End Property

    Public Property ToolsSharedSettings As ToolsSharedSettings
        Get
            Return _ToolsSharedSettings
        End Get
        Set(value As ToolsSharedSettings)
            If _ToolsSharedSettings Is Nothing OrElse Not _ToolsSharedSettings.Equals(value) Then
                _ToolsSharedSettings = value
                NotifyPropertyChanged("ToolsSharedSettings")
            End If
        End Set
    End Property

    Public ReadOnly Property SelectSingleDatabaseCommand As New DelegateCommand(AddressOf ExecuteSelectSingleDatabase)

    Private Sub ExecuteSelectSingleDatabase()
        ' An empty result means the selection was cancelled, and the current database name is
        ' kept.
        Dim selectParams As New SelectDatabaseParams With {.SelectedDatabase = Settings.SingleDatabaseName, .AllowEditing = True}
        Dim databaseName As String
        databaseName = Common6.UI.SelectDatabaseWindow.Show(Me, _SharedSettings.FileLocations.SqlConnectionSettings.ConnectionString,
            DatabaseDescription.DatabaseTypeEnum.UnknownMyriad27_MediaEngine, "Select database", selectParams)
        If databaseName = "" Then Exit Sub
        Settings.SingleDatabaseName = databaseName
    End Sub

    Public ReadOnly Property SelectNewsDatabaseCommand As New DelegateCommand(AddressOf ExecuteSelectNewsDatabase)

    Private Sub ExecuteSelectNewsDatabase()

        Dim selectParams As New SelectDatabaseParams With {.SelectedDatabase = Settings.NewsDatabaseName, .AllowEditing = False}
        Dim dbType As DatabaseDescription.DatabaseTypeEnum
        ' The legacy flag picks which database type is listed. Editing in the selector is allowed
        ' only for the non-legacy type.
        If Settings.IsLegacyNewsSEDatabase Then
            dbType = DatabaseDescription.DatabaseTypeEnum.NewsSE
        Else
            dbType = DatabaseDescription.DatabaseTypeEnum.MyriadNews
            selectParams.AllowEditing = True
        End If
        Dim databaseName As String
        databaseName = Common6.UI.SelectDatabaseWindow.Show(Me, _SharedSettings.FileLocations.SqlConnectionSettings.ConnectionString, dbType, "Select database", selectParams)
        If databaseName = "" Then Exit Sub
        Settings.NewsDatabaseName = databaseName
    End Sub

    Private Sub GenerateReadApiKeyButton_Click(sender As Object, e As RoutedEventArgs) Handles GenerateReadApiKeyButton.Click
        ' Replaces the read key with a fresh 20-character random string, and the write key button
        ' below does the same for the write key.
        Settings.OpenApi.ReadKey = RESSettings.OpenApiSettings.GetRandomString(20)
    End Sub

    Private Sub GenerateWriteApiKeyButton_Click(sender As Object, e As RoutedEventArgs) Handles GenerateWriteApiKeyButton.Click
        Settings.OpenApi.WriteKey = RESSettings.OpenApiSettings.GetRandomString(20)
    End Sub

    Private Sub _Settings_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _Settings.PropertyChanged
        ' Switching the legacy flag clears the news database name, so a name from the other
        ' database type is not kept.
        If e.PropertyName = NameOf(_Settings.IsLegacyNewsSEDatabase) Then
            ' reset the database name because there's a different valid list of names for legacy DBs
            Settings.NewsDatabaseName = Nothing
        End If
    End Sub
End Class
