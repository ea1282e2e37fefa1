' Handles the main window's menu items, commands and window events for the OCP stations and their
' outputs. Each command property returns a stored DelegateCommand, and the paired Can… predicate
' mostly just rejects Nothing, so a command only runs for a selected station or output. Menu
' handlers work on the running stations in OcpEngine.OCPStations or on the saved profile in
' My.Application.OcpSettings, and dialogs are owned by this window. Adding an output goes in
' order: a type chooser, then an output built from that type or from an imported XML file, then
' the station is attached, then a settings window matching the output's type. Selection changes in
' the outputs grid make the edit and export commands re-check whether they can run.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Threading
Imports GaldeLio.Common6
Imports GaldeLio.Common6.Metrics
Imports GaldeLio.Common6.UI
Imports GaldeLio.Common6.Utility
Imports GaldeLio.Directory6.UI
Imports GaldeLio.Localisation
Imports GaldeLio.MyriadCore6
Imports GaldeLio.MyriadCore6.Models
Imports GaldeLio.MyriadCore6.WallBrowser
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.Assets.MediaContent
Imports GaldeLio.MyriadDatabaseCore6.Assets.Schedules
Imports GaldeLio.MyriadDatabaseCore6.OCP
Imports GaldeLio.MyriadDatabaseCore6.OCP.Outputs
Imports GaldeLio.MyriadDatabaseCore6.UI
Imports GaldeLio.MyriadMediaEngineCore6.Models
Imports GaldeLio.MyriadOCP6.OCP
Imports GaldeLio.MyriadOCP6.Outputs
Imports GongSolutions.Wpf.DragDrop
Imports Hardcodet.Wpf.TaskbarNotification
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Prism.Commands
Imports Telerik.Windows.Controls.Navigation

Partial Friend Class MainWindow
    Inherits Window
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Builds a new output for the given station in two ways. If no import file was picked, the
    ''' chosen type decides the class. If an import file was picked, its XML decides the class and
    ''' the settings. Either way it then opens the settings editor that fits the output's type.
    ''' </summary>
    Private Sub AddOutput(station As OCPStation)
        Dim _AddOutputWindow As New AddOutputWindow(station) With {
            .Owner = Me
        }
        ' If the chooser is closed without confirming, the method ends before anything is created.
        If _AddOutputWindow.ShowDialog <> True Then
            Exit Sub
        End If
        Dim _Window As Window = Nothing
        Dim _NewOutput As OcpOutputBase = Nothing
        ' A VBControl type is built from its own ini file by CustomOutputFactory, and the other
        ' types are built by enum value. A type with no case here leaves _NewOutput as Nothing, so
        ' no settings window opens later.
        If String.IsNullOrWhiteSpace(_AddOutputWindow.ImportSettingsFile) = True Then
            If _AddOutputWindow.OutputType.TypeInfoType = OutputTypeInfo.TypeInfoEnum.VBControl Then
                _NewOutput = CustomOutputFactory.CreateFromFile(_AddOutputWindow.OutputType.IniFilename, False)
            Else
                Select Case _AddOutputWindow.OutputType.Type
                    Case OutputTypeEnum.Http
                        _NewOutput = New HttpOutput
                    Case OutputTypeEnum.IpSerial
                        _NewOutput = New IpSerialOutput
                    Case OutputTypeEnum.DAB
                        _NewOutput = New DABOutput
                    Case OutputTypeEnum.ArqivaDAB
                        _NewOutput = New ArqivaDABOutput
                    Case OutputTypeEnum.DABify
                        _NewOutput = New DABifyOutput
                    Case OutputTypeEnum.FileFTP
                        _NewOutput = New FileFtpOutput
                    Case OutputTypeEnum.GaldeLio
                        _NewOutput = New GaldeLioOutput
                End Select
            End If
        End If

        ' The import file needs a galdeLio.Ocp5 root with an outputSettings child.
        ' CreateFromXElement picks the concrete output class from that element, and
        ' LoadFromXElement then fills in its settings.
        If String.IsNullOrWhiteSpace(_AddOutputWindow.ImportSettingsFile) = False Then
            Dim _Doc = XDocument.Load(_AddOutputWindow.ImportSettingsFile)
            Dim _BaseElement = _Doc.Element("galdeLio.Ocp5")
            Dim _OutputSettingsElement = _BaseElement.Element("outputSettings")
            _NewOutput = OcpOutputBase.CreateFromXElement(_OutputSettingsElement)
            ' If the element names no output type it can build, the import is dropped without a
            ' message.
            If _NewOutput Is Nothing Then
                Exit Sub
            End If
            _NewOutput.LoadFromXElement(_OutputSettingsElement)
        End If

        If _NewOutput IsNot Nothing Then
            ' Station must be set before the settings window is chosen, because the GaldeLio case
            ' reads Station.StationId.
            _NewOutput.Station = station
            ' The editor is chosen from the output object's own OutputType, not from the chooser's
            ' selection, so an imported output gets the editor for its type. Any OutputType with
            ' no case here leaves _Window as Nothing.
            Select Case _NewOutput.OutputType
                Case OutputTypeEnum.Http
                    _Window = New HttpOutputSettingsWindow(New HttpOutputSettingsViewModel(_NewOutput))
                Case OutputTypeEnum.IpSerial
                    _Window = New IpSerialOutputSettingsWindow(New IpSerialOutputSettingsViewModel(_NewOutput))
                Case OutputTypeEnum.DAB
                    _Window = New DABOutputSettingsWindow(New DABOutputSettingsViewModel(_NewOutput))
                Case OutputTypeEnum.ArqivaDAB
                    _Window = New ArqivaDABOutputSettingsWindow(New ArqivaDABOutputSettingsViewModel(_NewOutput))
                Case OutputTypeEnum.DABify
                    _Window = New DABifyOutputSettingsWindow(New DABifyOutputSettingsViewModel(_NewOutput))
                Case OutputTypeEnum.FileFTP
                    _Window = New FileFtpOutputSettingsWindow(New FileFtpOutputSettingsViewModel(_NewOutput))
                Case OutputTypeEnum.GaldeLio
                    ' Both lookups are null-conditional, so a station the database doesn't know
                    ' gives empty strings for the API key and the station name.
                    Dim _Vm = New GaldeLioOutputSettingsViewModel(_NewOutput)
                    ' When no station info is found, the API key and station name are empty strings
                    ' rather than Nothing.
                    _Vm.APIKey = If(My.Application.MyriadDatabase.GetStationInfo(_NewOutput.Station.StationId)?.BRApiKey, "")
                    _Vm.Model.Settings.BRStationName = If(My.Application.MyriadDatabase.GetStationInfo(_NewOutput.Station.StationId)?.StationName, "")
                    _Window = New GaldeLioOutputSettingsWindow(_Vm)
            End Select
        End If

        ' The settings window is modal and owned by this window, and its result is not checked
        ' here.
        If _Window IsNot Nothing Then
            _Window.Owner = Me
            _Window.ShowDialog()
        End If

    End Sub


    ''' <summary>
    ''' If the sender is not a RadGridView, or no row is selected, output is Nothing, CanEditOutput
    ''' returns False and nothing runs.
    ''' </summary>
    Public Sub OutputDoubleClick(sender As Object, e As MouseEventArgs)
        Dim output = TryCast(TryCast(sender, Telerik.Windows.Controls.RadGridView)?.SelectedItem, OcpOutputBase)
        If EditOutputCommand.CanExecute(output) Then
            EditOutputCommand.Execute(output)
        End If
    End Sub

    Public ReadOnly Property OpenHistoryCommand As DelegateCommand(Of OCP.OCPStation)
        Get
            Return _OpenHistoryCommand
        End Get
    End Property

    Private Function CanOpenHistory(item As OCP.OCPStation) As Boolean
        Return item IsNot Nothing
    End Function

    ''' <summary>
    ''' The history list is copied into a new ObservableCollection. The window is shown modelessly
    ''' with Show, so several history windows can be open beside the main window.
    ''' </summary>
    Private Sub OpenHistory(item As OCP.OCPStation)
        Dim _HistoryWindow = New HistoryWindow(item) With {
            .Owner = Me,
            .Items = New ObjectModel.ObservableCollection(Of RecentOcpItem)(item.Items)
        }
        _HistoryWindow.Show()
    End Sub

    Public ReadOnly Property EditOutputCommand As DelegateCommand(Of OcpOutputBase)
        Get
            Return _EditOutputCommand
        End Get
    End Property

    Private Function CanEditOutput(arg As OcpOutputBase) As Boolean
        Return arg IsNot Nothing
    End Function

    Public ReadOnly Property EditStationCommand As DelegateCommand(Of OCP.OCPStation)
        Get
            Return _EditStationCommand
        End Get
    End Property


    Private Function CanExecuteEditStation(item As OCP.OCPStation) As Boolean

        Return item IsNot Nothing

    End Function


    ''' <summary>
    ''' Close raises MainWindow_Closing, so the user is still asked to confirm. Any exception from
    ''' closing is swallowed.
    ''' </summary>
    Private Sub FileExitMenu_Click(sender As Object, e As RoutedEventArgs) Handles FileExitMenu.Click

        Try

            Me.Close()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Only list items whose DataContext is an OCPStation open the station editor, and other rows
    ''' are ignored.
    ''' </summary>
    Private Sub GroupsList_RowDoubleClick(sender As Object, e As MouseButtonEventArgs)

        If TypeOf sender Is ListBoxItem Then
            Dim _FrameworkSender = CType(sender, ListBoxItem)
            Dim _OCPStation = TryCast(_FrameworkSender.DataContext, OCP.OCPStation)
            If _OCPStation IsNot Nothing Then
                ExecuteEditStation(_OCPStation)
            End If

        End If

    End Sub


    Private Sub VersionHistoryMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles VersionHistoryMenuItem.Click
        DisplayVersionHistoryInformation(True)
    End Sub

    ''' <summary>
    ''' Opens the version history HTML file. When forceDisplay is True (from the menu), the registry
    ''' preference is skipped. Otherwise the ShowVersionHistoryOnStartup DWORD decides, and it reads
    ''' as 1 when it is missing. Any failure, such as a registry error, quietly leaves the method.
    ''' </summary>
    Private Sub DisplayVersionHistoryInformation(forceDisplay As Boolean)

        Dim _DocPath = IO.Path.Combine(My.Application.Info.DirectoryPath, "Docs", "MyriadSupportApplicationsVersionHistory.html")
        Try
            Dim _FileDateUtc = IO.File.GetLastWriteTimeUtc(_DocPath)
            If forceDisplay = False Then
                Dim _ShowOnStartup = CalriDex.ReadDWord(CalriDex.HiveConstants.HKEY_CURRENT_USER,
                                                          SharedSettings.SharedHkcuRegistryKeyBase, "ShowVersionHistoryOnStartup", 1)
                Select Case _ShowOnStartup

                    Case CInt(ApplicationSettings.ShowVersionHistoryOnStartupEnum.NoneEver)
                        Exit Sub
                    Case CInt(ApplicationSettings.ShowVersionHistoryOnStartupEnum.NewVersion)
                        ' SpecifyKind marks the stored setting as UTC, so it compares with
                        ' GetLastWriteTimeUtc on the same footing.
                        Dim _LastSeenUtc = DateTime.SpecifyKind(My.Settings.LastVersionInformationDateUtc, DateTimeKind.Utc)
                        ' The two-second margin absorbs small timestamp differences. A file
                        ' written 1 second after the recorded value is not shown, while one
                        ' written 3 seconds after it is shown.
                        If _FileDateUtc > _LastSeenUtc.AddSeconds(2) Then
                            'Good to go
                        Else
                            Exit Sub
                        End If
                    ' AllVersions has no body, so it falls through to opening the document. Values
                    ' the enum doesn't list exit.
                    Case CInt(ApplicationSettings.ShowVersionHistoryOnStartupEnum.AllVersions)
                    Case Else
                        Exit Sub
                End Select

            End If


            ' A failure to launch the document is ignored, but the file date is still recorded
            ' below.
            Try
                Process.Start(_DocPath)
            Catch ex As Exception

            End Try

            ' Recording the file's date means NewVersion mode stays quiet until the document is
            ' rewritten.
            My.Settings.LastVersionInformationDateUtc = _FileDateUtc
            My.Settings.Save()

        Catch ex As Exception

        End Try

    End Sub

    Public ReadOnly Property AppSettingsCommand As DelegateCommand
        Get
            Return _AppSettingsCommand
        End Get
    End Property
    ''' <summary>
    ''' Always True, so the settings command is never disabled.
    ''' </summary>
    Private Function CanExecuteOcpSettings() As Boolean
        Return True
    End Function


    ''' <summary>
    ''' When the application itself is exiting, the prompt is skipped. Otherwise No is the default
    ''' button, and choosing it cancels the close.
    ''' </summary>
    Friend Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If My.Application.ExitInProgress = True Then
            Exit Sub
        End If

        Dim _CloseMB = HelperWpf.TopMostMessageBox.Show(String.Format(Localisation.My.Resources.GeneralResources.CloseApplicationPromptText, My.Application.Info.ProductName), GeneralCode.GetApplicationTitle(), MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No)
        If _CloseMB = MessageBoxResult.No Then
            e.Cancel = True
        End If

    End Sub


    Private Sub MediaWallBrowserMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles MediaWallBrowserMenuItem.Click
        DbCoreUIShared.ShowSharedMediaBrowser(My.Application.MyriadDatabase, 0, Nothing, Me, 0, MediaContentTypesEnum.Audio)
    End Sub

    ''' <summary>
    ''' Collapsing and expanding only flip each station's Settings.IsCollapsed flag, and the visible
    ''' change comes from whatever is bound to it.
    ''' </summary>
    Private Sub CollapseAllStationsMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles CollapseAllStationsMenuItem.Click
        For Each _Station In OcpEngine.OCPStations
            _Station.Settings.IsCollapsed = True
        Next
    End Sub

    Private Sub ExpandAllStationsMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles ExpandAllStationsMenuItem.Click
        For Each _Station In OcpEngine.OCPStations
            _Station.Settings.IsCollapsed = False
        Next
    End Sub

    ''' <summary>
    ''' Starting and stopping all stations is done only by setting each station's
    ''' Settings.IsEnabled. Nothing here calls the engine directly.
    ''' </summary>
    Private Sub StartAllStationsMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles StartAllStationsMenuItem.Click
        For Each _Station In OcpEngine.OCPStations
            _Station.Settings.IsEnabled = True
        Next
    End Sub

    Private Sub StopAllStationsMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles StopAllStationsMenuItem.Click
        For Each _Station In OcpEngine.OCPStations
            _Station.Settings.IsEnabled = False
        Next
    End Sub

    Public ReadOnly Property CheckForUpdatesCommand As DelegateCommand
        Get
            Return _CheckForUpdatesCommand
        End Get
    End Property

    ''' <summary>
    ''' Changing the database wipes the initial database name and both station lists, Stations and
    ''' StationIds, together, then saves the profile. Stations already running in this session are
    ''' not stopped here, which is why the user is told a restart may be needed.
    ''' </summary>
    Private Sub ChangeDatabaseMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles ChangeDatabaseMenuItem.Click
        If HelperWpf.TopMostMessageBox.Show(String.Format(MyriadDatabaseCore6.My.Resources.OCPResources.ChangeDatabaseMyriadOCPIsUsingPromptText, Environment.NewLine), GeneralCode.GetApplicationTitle(), MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.No Then
            Exit Sub
        End If
        My.Application.OcpSettings.InitialDatabase = ""
        My.Application.OcpSettings.Stations.Clear()
        My.Application.OcpSettings.StationIds.Clear()
        My.Application.OcpSettings.SaveProfile()

        HelperWpf.TopMostMessageBox.Show(MyriadDatabaseCore6.My.Resources.OCPResources.MayNeedToRestartMyriadOCPToChooseNewDatabaseText, GeneralCode.GetApplicationTitle(), MessageBoxButton.OK, MessageBoxImage.Information)

    End Sub
    Public ReadOnly Property ManualUpdateCommand As DelegateCommand(Of OCP.OCPStation)
        Get
            Return _ManualUpdateCommand
        End Get
    End Property

    Private Function CanManualUpdate(item As OCP.OCPStation) As Boolean
        Return item IsNot Nothing
    End Function
    Private Sub ManualUpdate(item As OCP.OCPStation)
        Dim _ManualUpdateWindow = New NowPlayingWindow(My.Application.MyriadDatabase, item) With {
            .Owner = Me
        }
        _ManualUpdateWindow.ShowDialog()
    End Sub

    Public ReadOnly Property ShowFormatCreatorCommand As DelegateCommand(Of OcpStation)
        Get
            Return _ShowFormatCreatorCommand
        End Get
    End Property
    Private Function CanShowFormatCreator(item As OcpStation) As Boolean
        Return item IsNot Nothing
    End Function
    Private Sub ShowFormatCreator(item As OCP.OCPStation)
        Dim _CreatorWindow = New FormatCreatorWindow(item) With {
            .Owner = Me
        }
        _CreatorWindow.ShowDialog()
    End Sub
    ''' <summary>
    ''' Removes one running station from both the saved profile and the engine, after the user picks
    ''' it and confirms.
    ''' </summary>
    Private Sub RemoveStationMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles RemoveStationMenuItem.Click
        Dim stationInfos = My.Application.MyriadDatabase.ReadStationInfos(Nothing, True, False)

        If stationInfos IsNot Nothing Then
            ' The picker list is narrowed to Station and Str_Station types, and then to ids that
            ' OcpEngine is running now. Only stations actually in use can be picked.
            stationInfos = stationInfos.Where(Function(s) s.StationType = StationInfo.StationTypeEnum.Station OrElse s.StationType = StationInfo.StationTypeEnum.Str_Station).ToList()

            Dim runningStationIds = OcpEngine.OCPStations.Select(Function(s) s.StationId).ToList()

            Dim pickerParams = New MyriadDatabaseCore6.UI.SelectStationWindow.SelectStationParams With {
                    .ShowOnAirInformation = True
                }
            pickerParams.OverrideStationsList = stationInfos.Where(Function(si) runningStationIds.Contains(si.StationId)).ToList()
            Dim pickerWindow = New MyriadDatabaseCore6.UI.SelectStationWindow(My.Application.MyriadDatabase, StationInfo.StationTypeEnum.Station, pickerParams) With {
                    .Owner = Me
                }
            If pickerWindow.ShowDialog Then
                ' Only the first selected station is handled, even if the picker allows more than
                ' one.
                Dim chosenStation = pickerWindow.Stations.Where(Function(s) s.Selected).FirstOrDefault
                If chosenStation IsNot Nothing Then
                    If HelperWpf.TopMostMessageBox.Show(String.Format(MyriadDatabaseCore6.My.Resources.OCPResources.RemoveStationFromOCPPromptText, chosenStation.Model.StationName), GeneralCode.GetApplicationTitle(), MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                        Dim engineStation = OcpEngine.OCPStations.Where(Function(s) s.StationId = chosenStation.Model.StationId).FirstOrDefault()
                        Dim profileStation = My.Application.OcpSettings.Stations.Where(Function(s) s.StationId = chosenStation.Model.StationId).FirstOrDefault()
                        ' The profile's Stations and StationIds lists are changed in memory first.
                        ' The engine drops the station only when SaveProfile reports success.
                        My.Application.OcpSettings.Stations.Remove(profileStation)
                        My.Application.OcpSettings.StationIds.Remove(chosenStation.Model.StationId)
                        If My.Application.OcpSettings.SaveProfile Then
                            OcpEngine.RemoveStation(engineStation)
                        End If
                    End If
                End If
            End If

        End If

    End Sub

    Public ReadOnly Property SocialPostCommand As DelegateCommand(Of OcpStation)
        Get
            Return _SocialPostCommand
        End Get
    End Property
    Private Function CanDoSocialPost(item As OcpStation) As Boolean
        Return item IsNot Nothing
    End Function

    Public ReadOnly Property ImportFromSECommand As DelegateCommand(Of OcpStation)
        Get
            Return _ImportFromSECommand
        End Get
    End Property
    ''' <summary>
    ''' The event is logged through _WindowWatcher before the modal import window opens for the
    ''' station.
    ''' </summary>
    Private Sub ImportFromSE(item As OcpStation)
        _WindowWatcher.TrackEvent(NameOf(ImportFromSE))
        Dim w = New ImportFromOCP4SEWindow With {.Owner = Me, .OCPStation = item}
        w.ShowDialog()
    End Sub

    ''' <summary>
    ''' Enables importing only when the legacy v4 profile with the current profile name has at least
    ''' one output subkey under any station subkey in HKLM. For example, station keys with 0 and 3
    ''' output subkeys give a count of 3, which is True, while all-empty station keys give False.
    ''' The registry is read again each time the command's CanExecute is queried.
    ''' </summary>
    Private Function CanImportFromSE(item As OcpStation) As Boolean
        If item Is Nothing Then Return False

        Dim profileKey = $"SOFTWARE\PrinoVik\Myriad OCP v4\Profiles\{My.Application.OcpSettings.ProfileName}"
        Dim stationCount = 0

        Try
            Using profileRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(profileKey, False)
                ' A missing profile key means there is nothing to import.
                If profileRegKey Is Nothing Then Return False
                For Each stationRegName In profileRegKey.GetSubKeyNames
                    Using stationRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey($"{profileKey}\{stationRegName}", False)
                        For Each outputRegName In stationRegKey.GetSubKeyNames()
                            ' Despite its name, stationCount counts output subkeys across all
                            ' stations, not stations.
                            stationCount += 1
                        Next
                    End Using
                Next
                Return stationCount > 0
            End Using
        Catch ex As Exception

        End Try
        Return False
    End Function


    Private Sub MainWindow_StateChanged(sender As Object, e As EventArgs) Handles Me.StateChanged
        ' Minimising hides the window to the tray only when the profile's MinimiseToSystemTray
        ' option is on.
        If Me.WindowState = WindowState.Minimized AndAlso My.Application.OcpSettings.MinimiseToSystemTray Then
            Me.Hide()
            ' The balloon tip appears only the first time, because ShowTrayPopup is set to True
            ' before it is shown. If saving that flag fails, the balloon is still shown.
            If Not My.Settings.ShowTrayPopup Then
                My.Settings.ShowTrayPopup = True
                Try
                    My.Settings.Save()
                Catch ex As Exception

                End Try
                ShowBalloonTip("Myriad OCP", MyriadDatabaseCore6.My.Resources.OCPResources.OCPIsRunningTaskbarText, BalloonIcon.Info)
            End If
        End If
    End Sub

    Private Sub OutputsListView_SelectionChanged(sender As Object, e As Telerik.Windows.Controls.SelectionChangeEventArgs)
        ' Both commands depend on the selected output, so they are told to re-query CanExecute
        ' whenever the selection changes.
        ExportOutputSettingsCommand.RaiseCanExecuteChanged()
        EditOutputCommand.RaiseCanExecuteChanged()
    End Sub

    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        ' This runs in OnSourceInitialized because the window's native handle exists by then. The
        ' dark-theme background hook needs that handle.
        If TelerikMethods.Current.IsDarkTheme Then
            BackgroundColourManager.HookWindowForBackground(Me)
        End If
    End Sub

End Class
