' Runs the WPF application lifecycle for an auto-import tool. Application_Startup shows a splash
' and awaits StartApplicationAsync, then opens the main window, starts the AutoImportEngine, a
' statistics timer and the update checker. StartApplicationAsync works through a fixed chain:
' profile, shared and importer settings, directory database, target database, station feature
' check, location registration and engine init. It returns a distinct ExitCodesEnum value at the
' first step that fails, and Startup passes that value to Shutdown. ShutdownApplicationAsync
' undoes the chain once, guarded by _IsShutdown, and is reached from Application_Exit or from the
' updater's close request; the updater path sets ExitInProgress so the two do not both run.
' CmdLineSilent is passed through most calls to keep dialogs and error reports from being shown.
Imports System.Configuration
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows.Media.Imaging
Imports GaldeLio.Common6
Imports GaldeLio.Common6.UI
Imports GaldeLio.Directory6
Imports GaldeLio.Directory6.UI
Imports GaldeLio.Localisation
Imports GaldeLio.MyriadAutoImporter6.My.Resources
Imports GaldeLio.MyriadAutoImporter6.AutoImporter
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.AzureMethods
Imports GaldeLio.MyriadDatabaseCore6.Stations
Imports GaldeLio.MyriadDatabaseCore6.UI
Imports GaldeLio.MyriadMediaEngineCore6
Imports GaldeLio.MyriadMediaEngineCore6.UI
Imports GaldeLio.MyriadPlayout6.Tools
Imports NetSparkleUpdater
Imports NetSparkleUpdater.AssemblyAccessors
Imports NetSparkleUpdater.Configurations
Imports NetSparkleUpdater.Enums
Imports NetSparkleUpdater.Interfaces
Imports NetSparkleUpdater.SignatureVerifiers
Imports NetSparkleUpdater.UI.WPF

Public Class Application : Inherits System.Windows.Application

  ''' <summary>
  ''' Splash shown during startup. It is cleared once loading finishes, so SetMainSplashAction and
  ''' other uses are only valid while Application_Startup is still running.
  ''' </summary>
  Public MainSplash As Common6.UI.SplashScreen
  ''' <summary>
  ''' Value restored to MainSplash.TopMost after each dialog. Application_Startup sets it False
  ''' before the splash is shown, so those restores keep the splash non-topmost.
  ''' </summary>
  Public SplashIsTopMost As Boolean = True

  Private Const MYRIADAUTOIMPORTER6_APPINSIGHTS_CONNSTRING As String =
    "InstrumentationKey=YOUR_INSTRUMENTATION_KEY;IngestionEndpoint=https://uksouth-1.in.applicationinsights.azure.com/;LiveEndpoint=https://uksouth.livediagnostics.monitor.azure.com/"
  Private Const MYRIADAUTOIMPORTER_RAYGUN_APIKEY As String = "YOUR_RAYGUN_API_KEY"
  Private Const MYRIADAUTOIMPORTER_DIRECTORY_APPNAME As String = "Myriad AutoImporter v6"
  Private Const MYRIADAUTOIMPORTER_PRODUCT_ID As Integer = 10111

  ''' <summary>
  ''' True when "/silent" appears anywhere in the command line, ignoring case. It is passed to
  ''' loaders and dialogs so failures are not shown to a user.
  ''' </summary>
  Public CmdLineSilent As Boolean = False
  Public SuppressApplicationMessageBoxes As Boolean = False

  Public AppMetrics As New Metrics(Me, False)

  Private _SharedSettings As SharedSettings
  Public LoggingBasePath As String

  Friend Sub SetMainSplashAction(action As String)
    MainSplash.SetCurrentAction(action)
  End Sub

  ''' <summary>
  ''' Builds a new AssemblyInfo from the executing assembly on every read. It is used for the
  ''' console title, the directory load log and the update version check.
  ''' </summary>
  Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
    <DebuggerHidden>
    Get
      Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly())
    End Get
  End Property

  Public Property SharedSettings As SharedSettings
    Get
      Return _SharedSettings
    End Get
    Set
      _SharedSettings = Value
    End Set
  End Property

  Private _DirectoryDatabase As DirectoryDatabase
  Friend Property DirectoryDatabase As DirectoryDatabase
    Get
      Return _DirectoryDatabase
    End Get
    Set
      _DirectoryDatabase = Value
    End Set
  End Property

  ''' <summary>
  ''' Declared WithEvents so its LogActionEvent is forwarded to the directory. Assign through the
  ''' MyriadDatabase property rather than this field, so _MyriadMedia stays in step with it.
  ''' </summary>
  Private WithEvents _MyriadDatabase As MyriadDatabase
  Public Property MyriadDatabase As MyriadDatabase
    Get
      Return _MyriadDatabase
    End Get
    Set
      ' Only a different instance replaces the field. The media object is taken from the new
      ' database, so assigning Nothing clears both.
      If _MyriadDatabase Is Nothing OrElse Not _MyriadDatabase.Equals(Value) Then
        _MyriadDatabase = Value
        _MyriadMedia = _MyriadDatabase?.Media
      End If
    End Set
  End Property

  ''' <summary>
  ''' Copies each database log item into the directory database; null items are ignored.
  ''' </summary>
  Private Sub _MyriadDatabase_LogActionEvent(ByVal sender As MyriadDatabase, logItem As EventItem) _
    Handles _MyriadDatabase.LogActionEvent
    If logItem Is Nothing Then Exit Sub
    AddEventToDirectoryAsync(logItem)
  End Sub

  Private WithEvents _MyriadMedia As MyriadMedia

  Public Property AutoImporterSettings As New Settings

  Private _ExitInProgress As Boolean
  Public Property ExitInProgress As Boolean
    Get
      Return _ExitInProgress
    End Get
    Friend Set(value As Boolean)
      If Not _ExitInProgress.Equals(value) Then
        _ExitInProgress = value
      End If
    End Set
  End Property

  Private _ImporterEngine As AutoImportEngine
  Friend Property ImporterEngine As AutoImportEngine
    Get
      Return _ImporterEngine
    End Get
    Set(value As AutoImportEngine)
      If _ImporterEngine Is Nothing OrElse Not _ImporterEngine.Equals(value) Then
        _ImporterEngine = value
      End If
    End Set
  End Property

  ''' <summary>
  ''' When True, StartApplicationAsync takes the shared settings and the initial database name from
  ''' AzureStorage.CurrentSettings instead of loading them locally.
  ''' </summary>
  Friend _IsAzureStation As Boolean
  Friend AzureAutoImporterSettings As AzAutoImporterSettings

  ''' <summary>
  ''' Null until the first statistics send, so its absence marks the first timer tick. It is
  ''' restarted after every send to measure STATS_INTERVAL.
  ''' </summary>
  Private _TimeSinceLastStatisticsStopwatch As Stopwatch
  ''' <summary>
  ''' UTC date of the last debug log cleanup; Date.MinValue means none has run in this process.
  ''' </summary>
  Private _LastDebugCleanupDateUtc As Date


  ''' <summary>
  ''' One-shot timer (AutoReset False) that is restarted at the end of each Elapsed handler. Ticks
  ''' therefore never overlap and come 30 seconds after each handler finishes.
  ''' </summary>
  Private WithEvents _AppTimer As Timers.Timer
  Private Sub _AppTimer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles _AppTimer.Elapsed
    Dim isFirstRun = _TimeSinceLastStatisticsStopwatch Is Nothing
    ' Example: the first tick, about 30 seconds after startup, sends with reason firstRun. Later
    ' ticks send only when more than an hour has passed since that send finished, so the second
    ' send comes on the first tick after the hour.
    If _TimeSinceLastStatisticsStopwatch Is Nothing OrElse _TimeSinceLastStatisticsStopwatch.Elapsed > STATS_INTERVAL Then
      Dim eventProps As New Dictionary(Of String, String)
      If isFirstRun Then
        eventProps.Add("reason", "firstRun")
      Else
        eventProps.Add("reason", "periodic")
      End If
      SendApplicationMetricsStatistics(eventProps)
    End If

    ' Cleanup runs at most once per UTC day while debugging is on, on the first tick of a new UTC
    ' day (or of the process) whose minute value is above 8. A tick at 00:05 UTC is skipped and
    ' one at 00:09 runs it; after a fresh start at 14:03 it waits until 14:09.
    If DebugCode.DebugEnabled And
       (_LastDebugCleanupDateUtc = Date.MinValue Or
        Date.Compare(Date.UtcNow.Date, _LastDebugCleanupDateUtc) > 0) Then
      If Date.UtcNow.Minute > 8 Then
        _LastDebugCleanupDateUtc = Date.UtcNow.Date
        ' Not awaited, so the timer restarts while the cleanup may still be running.
        DebugCode.CleanupAsync()
      End If
    End If
    ' The restart is needed because AutoReset is False; without it the timer would fire only once.
    _AppTimer.Start()
  End Sub

  ''' <summary>
  ''' Sends two telemetry events. App.Statistics carries counts of the engine's groups and is sent
  ''' only when the engine exists; App.Settings is filled by SharedSettings.FillMetricsStatistics.
  ''' Each event gets its own copy of sharedProps, so both share the reason entry without one
  ''' event's keys leaking into the other.
  ''' </summary>
  Private Sub SendApplicationMetricsStatistics(sharedProps As Dictionary(Of String, String))
    ' Skips a call made while a send is still running.
    If _SendStatsInProgress Then Exit Sub
    _SendStatsInProgress = True

    ' The stopwatch is stopped during the send and restarted at the end, so the hour is measured
    ' from when this send finished.
    If _TimeSinceLastStatisticsStopwatch IsNot Nothing Then _TimeSinceLastStatisticsStopwatch.Stop()
    If ImporterEngine IsNot Nothing Then
      Dim eventProps = New Dictionary(Of String, String)(sharedProps)
      Dim eventMetrics As New Dictionary(Of String, Double)

      eventMetrics("TotalNumberGroups") = ImporterEngine.Groups.Count
      eventProps("TotalNumberGroups") = ImporterEngine.Groups.Count

      Dim groups = ImporterEngine.Groups.Where(Function(g) g.IsEnabled).ToList
      eventMetrics("NumberEnabledGroups") = groups.Count
      eventProps("NumberEnabledGroups") = groups.Count

      ' Enabled groups are counted per source file selection type, one metric per type present.
      ' Example: three enabled groups, two of one type and one of another, give two
      ' SourceTypeCount entries valued 2 and 1. Types with no enabled group get no entry.
      Dim counts = (From g In groups
                    Group g By sType = g.Settings.SourceFileSelectionType Into Group
                    Select sourceType = sType, sourceCount = Group.Count)
      For Each c In counts
        eventMetrics.Add($"SourceTypeCount.{c.sourceType.ToString}", c.sourceCount)
      Next

      ' Same grouping by destination media item type. The distinct key prefix keeps these apart
      ' from the source type counts in the shared dictionary, where a repeated key would make Add
      ' throw.
      Dim typeCounts = (From g In groups
                        Group g By mType = g.Settings.DestinationMediaItemType Into Group
                        Select mediaType = mType, typeCount = Group.Count)
      For Each c In typeCounts
        eventMetrics.Add($"DestMediaTypeCount.{c.mediaType.ToString}", c.typeCount)
      Next

      ' Third grouping, by destination media range type, with its own key prefix.
      Dim rangeCounts = (From g In groups
                         Group g By rType = g.Settings.DestinationMediaRangeType Into Group
                         Select destMediaRangeType = rType, destinationCount = Group.Count)
      For Each c In rangeCounts
        eventMetrics.Add($"DestMediaRangeTypeCount.{c.destMediaRangeType.ToString}", c.destinationCount)
      Next

      AppMetrics.TrackEvent("App.Statistics", eventProps, eventMetrics)
    End If

    Dim settingsEventProps = New Dictionary(Of String, String)(sharedProps)
    SharedSettings.FillMetricsStatistics(settingsEventProps)
    AppMetrics.TrackEvent("App.Settings", settingsEventProps, Nothing)

    ' The stopwatch is created only here, so the next timer tick sees it as non-null and reports
    ' periodic.
    If _TimeSinceLastStatisticsStopwatch Is Nothing Then
      _TimeSinceLastStatisticsStopwatch = Stopwatch.StartNew
    Else
      _TimeSinceLastStatisticsStopwatch.Restart()
    End If

    _SendStatsInProgress = False
  End Sub
  Private ReadOnly STATS_INTERVAL As TimeSpan = TimeSpan.FromHours(1)
  Private _SendStatsInProgress As Boolean = False

  Private _IsShutdown As Boolean = False

  ''' <summary>
  ''' Created by SetupUpdateHandler. It is declared WithEvents so the exit and close handlers below
  ''' are wired to whichever instance it holds.
  ''' </summary>
  Friend WithEvents SparkleHandler As SparkleUpdater


  ''' <summary>
  ''' Records a telemetry event when the updater is about to exit the process to install an update.
  ''' </summary>
  Private Sub SparkleHandler_PreparingToExit(sender As Object, e As ComponentModel.CancelEventArgs) Handles _
    SparkleHandler.PreparingToExit
    AppMetrics.TrackEvent("ExitForAutomaticUpdate")
  End Sub

  ''' <summary>
  ''' Update configuration kept in the registry under the shared per-user key with an AutoUpdate
  ''' subkey, using one fixed application name.
  ''' </summary>
  Private Class SparkleCalriDexConfiguration
    Inherits RegistryConfiguration

    Public Sub New(referenceAssembly As String)
      MyBase.New(New AssemblyReflectionAccessor(referenceAssembly))
      MyBase.ApplicationName = "Myriad Playout Support Applications v6"
    End Sub

    Public Overrides Function BuildRegistryPath() As String
      Return ToolsSharedSettings.SharedHkcuRegistryKey & "\AutoUpdate"
    End Function
  End Class

  ''' <summary>
  ''' Async Sub, so callers cannot await it and exceptions from AddEventAsync do not reach them.
  ''' Items with no contact (reference 0) are attributed to the directory's current user if one is
  ''' logged in. With no directory database the item is dropped.
  ''' </summary>
  Public Async Sub AddEventToDirectoryAsync(eventItem As EventItem)
    If DirectoryDatabase IsNot Nothing Then
      With eventItem
        If .ContactReference = 0 And DirectoryDatabase.CurrentUser IsNot Nothing Then
          .ContactReference = DirectoryDatabase.CurrentUser.Reference
        End If
      End With
      Await DirectoryDatabase.AddEventAsync(eventItem)
    End If
  End Sub

  ''' <summary>
  ''' Returns Ok only after MyriadDatabase, DirectoryDatabase, SharedSettings, AutoImporterSettings
  ''' and ImporterEngine are all set and the engine's settings are loaded. Every earlier return
  ''' leaves the later steps undone.
  ''' </summary>
  Private Async Function StartApplicationAsync() As Task(Of ExitCodesEnum)
    ' Carries user settings over from an earlier install once. Failures are ignored so startup
    ' continues with the current values.
    If My.Settings.UpgradeRequired Then
      Try
        My.Settings.Upgrade()
        My.Settings.UpgradeRequired = False
        My.Settings.Save()
      Catch ex As Exception
      End Try
    End If

    SetMainSplashAction(GeneralResources.SelectingProfileEllipsisText)
    ' Profile choice: a /Profile= value on the command line wins. Next comes the fixed name
    ' Profile1 when multiple profiles are disabled; otherwise the user picks in a dialog
    ' preselected with the last profile.
    Dim profileName As String = ModGeneral.GetStringSection2(Environment.CommandLine, "/Profile", "=", False, " ", True)
    If profileName = "" Then
      If Not Profiles.IsMultiProfilesEnabled Then
        profileName = "Profile1"
      Else
        Dim profileParams As New SelectProfileParams With {.SelectedProfileName = My.Settings.LastProfile}
        ' The splash is dropped from topmost so the dialog is not hidden behind it.
        MainSplash.TopMost = False
        profileName = SelectProfileWindow.Show(MainSplash.Dialog, ProfileDescription.LocationTypeFlags.Local Or ProfileDescription.LocationTypeFlags.Azure, Nothing, profileParams)
        If profileName = "" Then
          DebugCode.ExitMethod("No profile selected")
          Return ExitCodesEnum.NoProfileSelected
        End If
        ' An empty dialog result means cancel. Otherwise the name is read back from the params
        ' object rather than taken from the return value.
        profileName = profileParams.SelectedProfileName
        MainSplash.TopMost = SplashIsTopMost
      End If
    End If
    My.Settings.LastProfile = profileName
    Try
      My.Settings.Save()
    Catch ex As Exception
    End Try

    ' The profile's local files directory must exist or be creatable; otherwise startup ends with
    ' NoProfileSelected.
    If Not SharedMethods.CreateDirectory(MediaEngCoreShared.GetMyriadLocalFilesDirectory(profileName, MediaEngCoreShared.MyriadVersionEnum.Myriad6), CmdLineSilent) Then
      DebugCode.ExitMethod("No profile selected")
      Return ExitCodesEnum.NoProfileSelected
    End If

    Dim importerSettings As New Settings With {.ProfileName = profileName}
    ' For a cloud station the shared settings come from AzureStorage. This skips the local load
    ' below unless that object is Nothing.
    If _IsAzureStation Then
      With AzureStorage.CurrentSettings
        Console.Title = String.Format("{0} v{1} - '{2}'", Info.ProductName, Info.Version, AzureStorage.StationName)
        If .SharedSettings IsNot Nothing Then .SharedSettings.ProfileName = profileName
        SharedSettings = .SharedSettings
        importerSettings.InitialDatabase = .DatabasesLocationSettings.databaseName
      End With
    End If

    If SharedSettings Is Nothing Then
      SetMainSplashAction(DatabaseResources.LoadingSharedSettingsEllipsisText)
      SharedSettings = New SharedSettings
      ' The load result decides below whether the settings window is needed. An importer profile
      ' that does not load is saved once so it exists from then on.
      Dim loadResult = SharedSettings.LoadProfile(profileName, False, If(CmdLineSilent, SharedSettings.LoadProfileReportingLevelFlags.None, SharedSettings.LoadProfileReportingLevelFlags.All))
      If Not importerSettings.LoadProfile(profileName, CmdLineSilent) Then
        importerSettings.SaveProfile()
      End If
      ToolsSharedSettings.Current.LoadProfile(profileName, CmdLineSilent)
      ' Loaded needs nothing more. NotFound or Invalid opens the settings window on freshly loaded
      ' copies: cancelling ends startup with SharedSettingsLoadFailed, and saving reloads all
      ' three settings sets from the profile. Any other result carries on with what was loaded.
      Select Case loadResult
        Case SharedSettings.LoadSettingsResultEnum.Loaded
        Case SharedSettings.LoadSettingsResultEnum.NotFound, SharedSettings.LoadSettingsResultEnum.Invalid
          Dim toolsSettings As New ToolsSharedSettings
          toolsSettings.LoadProfile(My.Application.SharedSettings.ProfileName, False)
          Call New SharedSettings().LoadProfile(My.Application.SharedSettings.ProfileName, False, SharedSettings.LoadProfileReportingLevelFlags.All)
          Dim editSettings As New Settings
          editSettings.LoadProfile(My.Application.SharedSettings.ProfileName, False)
          If Not New AutoImporterSettingsWindow(SharedSettings, editSettings, toolsSettings).ShowDialog() Then
            DebugCode.ExitMethod("failed to SharedSettings.LoadProfile")
            Return ExitCodesEnum.SharedSettingsLoadFailed
          End If
          loadResult = SharedSettings.LoadProfile(profileName, False, If(CmdLineSilent, SharedSettings.LoadProfileReportingLevelFlags.None, SharedSettings.LoadProfileReportingLevelFlags.All))
          importerSettings = New Settings
          importerSettings.LoadProfile(profileName, CmdLineSilent)
          ToolsSharedSettings.Current.LoadProfile(profileName, CmdLineSilent)
      End Select
    End If

    ' Must be set before AutoImportEngine.Current.Init, which is given this path for the engine's
    ' logs.
    LoggingBasePath = SharedSettings.FileLocations.GetLogPath(SharedSettings.FileLocationsClass.LogPathTypeEnum.Application)
    AutoImporterSettings = importerSettings

    SetMainSplashAction(GeneralResources.LoadingSecurityDirectoryEllipsisText)
    Dim productInfo As New ProductInfo("NoLicense", "NOPSQUID", MYRIADAUTOIMPORTER_DIRECTORY_APPNAME, MYRIADAUTOIMPORTER_PRODUCT_ID)
    Dim directoryDb As New DirectoryDatabase(productInfo)
    With directoryDb
      .LoadProfile(profileName, True)
      .SqlConnectionSettings = New SqlConnectionSettings(_SharedSettings.FileLocations.SqlConnectionSettings.ConnectionString)

      ' A custom directory database name overrides the default only when the option is enabled and
      ' the name is non-empty.
      If SharedSettings.FileLocations.UseCustomDirectoryName AndAlso SharedSettings.FileLocations.CustomDirectoryName > "" Then
        directoryDb.DatabaseName = SharedSettings.FileLocations.CustomDirectoryName
      End If

      Try
        ' A False result and an exception both end startup with DirectoryOpenFailed. The exception
        ' is reported unless silent.
        If Not Await directoryDb.OpenDefaultDatabaseAsync(True, CmdLineSilent) Then
          DebugCode.ExitMethod2(DebugMode.Detailed, "failed to open Directory Database")
          Return ExitCodesEnum.DirectoryOpenFailed
        End If
      Catch ex As Exception
        DebugCode.ReportError(DatabaseResources.OpeningTheDirectoryDatabaseErrorText, ex, CmdLineSilent)
        DebugCode.ExitMethod2(DebugMode.Detailed, "failed to open Directory Database")
        Return ExitCodesEnum.DirectoryOpenFailed
      End Try
    End With
    ' Assigned only after opening succeeds, so AddEventToDirectoryAsync never receives an unopened
    ' directory.
    DirectoryDatabase = directoryDb
    Await DirectoryDatabase.LogApplicationLoadedAsync(My.Application.Info, Not AzureStorage.IsConnected)

    SetMainSplashAction(DatabaseResources.CheckingForDatabaseEllipsisText)
    ' Database choice: first a /Database= value that exists on the server, then the saved
    ' InitialDatabase if it still exists, then a selection dialog. A saved name that no longer
    ' exists is cleared so the chosen one replaces it below.
    With SharedSettings.FileLocations
      Dim databaseName As String = ""
      Dim cmdLineDatabase As String = ModGeneral.GetStringSection2(Environment.CommandLine, "/Database", "=", False, " ", True)
      If cmdLineDatabase > "" Then
        SetMainSplashAction(String.Format(DatabaseResources.CheckingCommandLineDatabaseExistsEllipsisText, cmdLineDatabase))
        If Await Databases.CheckDatabaseExistsAsync(.SqlConnectionSettings.ConnectionString, cmdLineDatabase, CmdLineSilent) Then
          databaseName = cmdLineDatabase
        Else
          cmdLineDatabase = ""
        End If
      End If

      If databaseName = "" AndAlso AutoImporterSettings.InitialDatabase > "" Then
        SetMainSplashAction(String.Format(DatabaseResources.CheckingDatabaseInSettingsExistsEllipsisText, AutoImporterSettings.InitialDatabase))
        If Await Databases.CheckDatabaseExistsAsync(.SqlConnectionSettings.ConnectionString, AutoImporterSettings.InitialDatabase, CmdLineSilent) Then
          databaseName = AutoImporterSettings.InitialDatabase
        Else
          AutoImporterSettings.InitialDatabase = ""
        End If
      End If

      If databaseName = "" Then
        MainSplash.TopMost = False
        SetMainSplashAction(DatabaseResources.AskingUserToSelectDatabaseEllipsisText)
        Dim databaseParams As New SelectDatabaseParams With {.SelectedDatabase = My.Settings.LastDatabase, .AllowEditing = True}
        databaseName = SelectDatabaseWindow.Show(MainSplash.Dialog, SharedSettings.FileLocations.SqlConnectionSettings.ConnectionString, DatabaseDescription.DatabaseTypeEnum.MyriadPlayout, "Select database", databaseParams)
        If databaseName = "" Then
          DebugCode.ExitMethod("User didn't select a database")
          Return ExitCodesEnum.NoDatabaseSelected
        End If
        MainSplash.TopMost = SplashIsTopMost
      End If

      ' Stores the chosen name only when none is saved. Example: with no saved name and
      ' /Database=X, X becomes the saved initial database. With a valid saved name Y, X is used
      ' for this run only and Y is kept.
      If AutoImporterSettings.InitialDatabase = "" Then
        AutoImporterSettings.InitialDatabase = databaseName
        AutoImporterSettings.SaveProfile()
      End If
      My.Settings.LastDatabase = databaseName

      DebugCode.Append("Creating Myriad Database object", DebugMode.Detailed, DebugIndent.None)
      Dim newDatabase As New MyriadDatabase(Nothing, SharedSettings.FileLocations, DirectoryDatabase)
      With newDatabase
        SetMainSplashAction(String.Format(DatabaseResources.OpeningDatabaseValueEllipsisText, databaseName))
        If Not Await .OpenDatabaseAsync(databaseName, SharedSettings.FileLocations.SqlConnectionSettings.ConnectionString, New OpenDatabaseParams(True, CmdLineSilent)) Then
          DebugCode.ExitMethod("Failed to Open the Myriad Database")
          Return ExitCodesEnum.DatabaseOpenFailed
        End If
        ' Housekeeping starts before the object is assigned to the MyriadDatabase property, which
        ' also picks up its Media object.
        .StartHousekeepingTimer(False)
      End With
      MyriadDatabase = newDatabase

      ' Startup needs at least one station with the AutoImporter feature enabled. A missing result
      ' counts as a read failure: its message is shown unless silent, and startup ends with
      ' DatabaseOpenFailed.
      Dim stationsResult = Await MyriadDatabase.ReadAnyFeaturesEnabledStationsAsync(StationInfo.StationTypeEnum.All, EnablerCodeFeaturesFlags.AutoImporter)
      If stationsResult?.Result Is Nothing Then
        If Not CmdLineSilent Then
          System.Windows.MessageBox.Show(If(stationsResult?.FailOrExceptionMessage(), ""), ___BRGeneral.GetApplicationTitle(), System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
        End If
        ___BRDebug.ExitMethod("Failed to check enabler codes")
        Return ExitCodesEnum.DatabaseOpenFailed
      End If

      Dim isFeatureEnabled As Boolean = False
      ' With no enabled station, a connected cloud station still passes when its AutoImporter
      ' settings text is longer than two characters.
      If stationsResult.Result.Count >= 1 Then
        isFeatureEnabled = True
      ElseIf stationsResult.Result.Count = 0 AndAlso AzureStorage.IsConnected AndAlso Not String.IsNullOrWhiteSpace(AzureStorage.CurrentSettings.AutoImporterSettings.Length) AndAlso AzureStorage.CurrentSettings.AutoImporterSettings.Length > 2 Then
        isFeatureEnabled = True
      End If

      ' The not-enabled message is shown without a silent check. The saved initial database is
      ' then cleared, so the next start asks for a database again unless /Database is given.
      If Not isFeatureEnabled Then
        Dim info1Text As String = ImporterGroupResources.AutoImporterFeatureIsNotEnabledInfo1Text
        Dim info2Text As String = ImporterGroupResources.AutoImporterFeatureIsNotEnabledInfo2Text
        Dim info3Text As String = ImporterGroupResources.AutoImporterFeatureIsNotEnabledInfo3Text
        System.Windows.MessageBox.Show(String.Format("{1}{0}{0}{2}{0}{0}{3}", vbLf, info1Text, info2Text, info3Text), ___BRGeneral.GetApplicationTitle(), System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
        My.Application.AutoImporterSettings.InitialDatabase = ""
        My.Application.AutoImporterSettings.SaveProfile()
        ___BRDebug.ExitMethod("No AutoImporter enabled station enablers")
        Return ExitCodesEnum.DatabaseOpenFailed
      End If
    End With

    SetMainSplashAction(GeneralResources.GettingRegisteringLocationIdEllipsisText)
    Dim locationResult As IntegerResult = Await MyriadDatabase.RegisterLocationAsync(New RegisterLocationParams(Environment.MachineName, LocationInfo.SoftwareTypeEnum.AutoImporter, GeneralCode.GetApplicationInformationalVersion(True), Nothing, profileName))
    ' A location id of 0 counts as failure; a valid id is stored on both the shared settings and
    ' the database.
    If locationResult.Result = 0 Then
      DebugCode.ExitMethod("Failed to Open the Myriad Database")
      Return ExitCodesEnum.LocationFailed
    End If
    SharedSettings.LocationId = locationResult.Result
    MyriadDatabase.LocationId = locationResult.Result

    ' The engine is a single shared instance. Init runs first with the open database and log path,
    ' then logging is set up for daily files, and then the engine's settings are loaded.
    AutoImportEngine.Current.Init(MyriadDatabase, My.Application.LoggingBasePath, My.Application.CmdLineSilent)
    ImporterEngine = AutoImportEngine.Current
    ImporterEngine.SharedLogging.SetupLogging(My.Application.LoggingBasePath, Nothing, AppLog.FileFlags.LogToFile Or AppLog.FileFlags.DailyFiles, CmdLineSilent)
    Await ImporterEngine.LoadSettingsAsync(CmdLineSilent)

    Return ExitCodesEnum.Ok
  End Function

  ''' <summary>
  ''' Tears down in reverse of startup: engine, user settings, main window, target database,
  ''' directory database, then logging and flushing before Shutdown with exitCode. _IsShutdown makes
  ''' later calls return at once, so both the Exit event and the updater can call this.
  ''' </summary>
  Friend Async Function ShutdownApplicationAsync(exitCode As ExitCodesEnum, remoteShutdownRequest As Boolean) As Task
    DebugCode.EnterMethod2(DebugMode.Detailed, "")
    Try
      ' A remote shutdown request is logged before the guard, so it is recorded even on a repeat
      ' call.
      If remoteShutdownRequest Then
        ImporterEngine?.SharedLogging?.Add(AppLogItemStruct.SourceTypeEnum.General, RemoteResources.RemoteShutdownRequestText, "")
      End If
    Catch ex As Exception
    End Try

    If _IsShutdown Then
      DebugCode.ExitMethod2(DebugMode.Detailed, "Already shutdown")
      Return
    End If
    _IsShutdown = True

    ' The engine is shut down first, while the databases it was given are still open.
    If ImporterEngine IsNot Nothing Then
      Await ImporterEngine.ShutdownAsync()
      ImporterEngine = Nothing
    End If

    Try
      My.Settings.Save()
    Catch ex As Exception
    End Try

    ' Window access goes through DispatchService so it works whichever thread this method resumes
    ' on.
    DispatchService.Invoke(Sub()
                             If MainWindow IsNot Nothing Then
                               MainWindow.Close()
                             End If
                           End Sub)

    If MyriadDatabase IsNot Nothing Then
      MyriadDatabase.CloseDatabase()
      ' Setting the property to Nothing also clears _MyriadMedia through its setter.
      MyriadDatabase = Nothing
    End If

    If DirectoryDatabase IsNot Nothing Then
      ' A failure to close the directory is ignored, leaving DirectoryDatabase set, so the
      ' remaining steps still run.
      Try
        Await DirectoryDatabase.CloseDatabaseAsync(CmdLineSilent)
        DirectoryDatabase = Nothing
      Catch ex As Exception
      End Try
    End If

    MediaEngCoreShared.AppLog.Add(AppLogItemStruct.SourceTypeEnum.General, "", GeneralResources.ClosedFinalTidyupCompleteText)
    DebugCode.ExitMethod2(DebugMode.Detailed, "")
    DebugCode.FlushAsyncLogs()

    ' Errors are ignored here; every resource above has already been released by this point.
    Try
      My.Application.Shutdown(exitCode)
    Catch ex As Exception
    End Try
  End Function

  Private Async Sub Application_Exit(sender As Object, e As System.Windows.ExitEventArgs) Handles Me.Exit
    DebugCode.EnterMethod2(DebugMode.Detailed, String.Format("Exit Code: {0}", e.ApplicationExitCode))
    ' Teardown is skipped for an AlreadyRunning exit code: a second instance stops before
    ' opening anything, so there is nothing to close. ExitInProgress
    ' is set by the update handler, which runs its own shutdown, so this check keeps a second one
    ' from starting.
    If Not _IsShutdown AndAlso e.ApplicationExitCode <> ExitCodesEnum.AlreadyRunning AndAlso Not ExitInProgress Then
      Await ShutdownApplicationAsync(ExitCodesEnum.Ok, False)
    End If
  End Sub

  ''' <summary>
  ''' Async Sub, started without awaiting at the end of Application_Startup. Any earlier updater is
  ''' disposed first so a repeat call does not leave two update loops. Nothing is created when
  ''' updates are disabled.
  ''' </summary>
  Friend Async Sub SetupUpdateHandler()
    If SparkleHandler IsNot Nothing Then
      SparkleHandler.Dispose()
      SparkleHandler = Nothing
    End If

    With ToolsSharedSettings.Current.Updates
      If .Settings.IsEnabled Then
        Try
          Dim appCastUrl As String = .Settings.GetAppCastUrl("00000000-0000-0000-0000-000000000000")
          ' Appcasts are verified in strict mode against the DSA public key file named here, and
          ' updater state is kept through SparkleCalriDexConfiguration.
          SparkleHandler = New SparkleUpdater(appCastUrl, New DSAChecker(SecurityMode.Strict, Nothing, "NetSparkle_DSA.pub")) With {.Configuration = New SparkleCalriDexConfiguration(Nothing)}

          ' The updater windows use the entry assembly's icon; the Icon is disposed once it has
          ' been converted to an image source.
          Using appIcon = System.Drawing.Icon.ExtractAssociatedIcon(Reflection.Assembly.GetEntryAssembly().ManifestModule.FullyQualifiedName)
            Dim sparkleUi As New UIFactory(IconUtilities.ToImageSource(appIcon))
            ' Under the dark theme each updater window is recoloured and brought forward;
            ' activation errors are ignored.
            If TelerikMethods.Current.IsDarkTheme Then
              sparkleUi.ProcessWindowAfterInit = Sub(win, factory)
                                                   MediaEngCoreUIShared.SetWindowColors(win)
                                                   Try
                                                     win.Activate()
                                                     win.Focus()
                                                   Catch ex As Exception
                                                   End Try
                                                 End Sub
            End If
            SparkleHandler.UIFactory = sparkleUi
          End Using

          ' Update windows are not forced onto the main thread, and update traffic uses TLS 1.2.
          SparkleHandler.ShowsUIOnMainThread = False
          SparkleHandler.SecurityProtocolType = Net.SecurityProtocolType.Tls12

          ' First-time setup: the feed URL is built with alpha and beta included so every track is
          ' searched for the running version. The flags are then reset to False.
          If Not .IsSettingsConfigured Then
            .Settings.IncludeAlpha = True
            .Settings.IncludeBeta = True
            SparkleHandler.AppCastUrl = .Settings.GetAppCastUrl("00000000-0000-0000-0000-000000000000")
            .Settings.IncludeAlpha = False
            .Settings.IncludeBeta = False

            Dim trackResult = Await NetSparkleHelper.CheckForCurrentVersionTrackInAppCast(My.Application.Info.Version, SparkleHandler)
            ' When the version is found, checks run at least on startup and only the matching
            ' pre-release track stays included. Example: a version found in the beta track sets
            ' IncludeBeta True and IncludeAlpha False; one found in neither pre-release track
            ' leaves both False. When it is not found, the flags stay False and the frequency is
            ' unchanged.
            If trackResult <> NetSparkleHelper.CheckTrackResultEnum.NotFound Then
              If .Settings.CheckFrequency < Common6.Updates.CheckFrequencyEnum.OnStartup Then
                .Settings.CheckFrequency = Common6.Updates.CheckFrequencyEnum.OnStartup
              End If
              .Settings.IncludeAlpha = (trackResult = NetSparkleHelper.CheckTrackResultEnum.Alpha)
              .Settings.IncludeBeta = (trackResult = NetSparkleHelper.CheckTrackResultEnum.Beta)
            End If
            ' Saved in either case, then the feed URL is rebuilt from the final flags.
            ToolsSharedSettings.Current.SaveProfile()
            SparkleHandler.AppCastUrl = .Settings.GetAppCastUrl("00000000-0000-0000-0000-000000000000")
          End If

          ' Never does nothing. OnStartup makes one quiet check and shows the update window only
          ' if an update is available. Every other frequency starts a repeating check loop with
          ' that frequency's interval.
          Select Case .Settings.CheckFrequency
            Case Common6.Updates.CheckFrequencyEnum.Never
            Case Common6.Updates.CheckFrequencyEnum.OnStartup
              Dim updateInfo = Await SparkleHandler.CheckForUpdatesQuietly(False)
              If updateInfo.Status = UpdateStatus.UpdateAvailable Then
                SparkleHandler.ShowUpdateNeededUI(False)
              End If
            Case Else
              SparkleHandler.StartLoop(True, True, .Settings.GetCheckFrequencyInterval())
          End Select
        Catch ex As Exception
          ' Any failure while setting up updates is reported with the silent flag off.
          DebugCode.ReportError(String.Format(GeneralResources.CheckingTheUpdatesServerForAnyUpdatesForValueText, My.Application.Info.ProductName), ex, False)
        End Try
      End If
    End With
  End Sub

  ''' <summary>
  ''' Async form of the exit notification; it records the same telemetry event as the handler above.
  ''' </summary>
  Private Async Function SparkleHandler_PreparingToExitAsync(sender As Object, e As ComponentModel.CancelEventArgs) As Task Handles _
    SparkleHandler.PreparingToExitAsync
    AppMetrics.TrackEvent("ExitForAutomaticUpdate")
    Await Task.CompletedTask
  End Function

  ''' <summary>
  ''' Runs when the updater needs the process closed to install. ExitInProgress is raised first,
  ''' then the main window is closed and the shared shutdown runs, with errors ignored.
  ''' </summary>
  Private Async Function SparkleHandler_CloseApplicationAsync() As Task Handles SparkleHandler.CloseApplicationAsync
    ExitInProgress = True
    Try
      DispatchService.Invoke(Sub() Me.MainWindow.Close())
      Await ShutdownApplicationAsync(ExitCodesEnum.Ok, False)
    Catch ex As Exception
    End Try
    ' Shutdown is queued on the dispatcher afterwards, so the application still exits if
    ' ShutdownApplicationAsync failed before its own Shutdown call.
    Dispatcher.InvokeAsync(Sub() Shutdown())
  End Function

  ''' <summary>
  ''' Order matters here. Debug setup comes before anything that logs. The single-instance and disk
  ''' space checks exit before metrics, the splash or any database is touched. The main window is
  ''' shown only after StartApplicationAsync returns Ok.
  ''' </summary>
  Private Async Sub Application_Startup(sender As Object, e As System.Windows.StartupEventArgs) Handles Me.Startup
    TelerikMethods.SetTheme(TelerikMethods.ThemeEnum.Fluent, My.Application.Resources.MergedDictionaries)
    CmdLineSilent = Environment.CommandLine.IndexOf("/silent", StringComparison.InvariantCultureIgnoreCase) >= 0
    Xceed.Wpf.Toolkit.Licenser.LicenseKey = "YOUR-XCEED-LICENSE-KEY"
    DebugCode.InitDebug(Environment.GetCommandLineArgs().ToList())
    DebugCode.EnterMethod()

    DebugCode.Append("Setting library debug modes", DebugMode.Detailed, DebugIndent.None)
    CommonShared.SetDebugMode(DebugCode.SharedConfig)
    CommonUIShared.SetDebugMode(DebugCode.SharedConfig)
    DirectoryShared.SetDebugMode(DebugCode.SharedConfig)
    MediaEngCoreUIShared.SetDebugMode(DebugCode.SharedConfig)
    DbCoreUIShared.SetDebugMode(DebugCode.SharedConfig)

    ' A second instance exits with AlreadyRunning, which Application_Exit recognises and skips
    ' teardown for.
    If GeneralCode.IsApplicationAlreadyRunning(False) Then
      Shutdown(ExitCodesEnum.AlreadyRunning)
      Exit Sub
    End If

    ' Startup stops with NotEnoughDiskSpace when the system disk space check fails.
    If Not GeneralEx.CheckAvailableSystemDiskSpace(536870912L, CmdLineSilent) Then
      Shutdown(ExitCodesEnum.NotEnoughDiskSpace)
      Exit Sub
    End If

    ' Telemetry is initialised before the splash, and the computer name is used as the
    ' error-reporting user id.
    AppMetrics.InitializeApplication(New Metrics.InitMetricsParams(MYRIADAUTOIMPORTER6_APPINSIGHTS_CONNSTRING, MYRIADAUTOIMPORTER_RAYGUN_APIKEY, True), "AutoImporter")
    Metrics.SetRaygunUserId(My.Computer.Name)

    Dim splashInfo = Common6.UI.SplashScreen.SplashInfoClass.GetFromVbAssembly(Info)
    splashInfo.ProductColorHigh = System.Windows.Media.Colors.ForestGreen
    splashInfo.ProductColorLow = System.Windows.Media.Colors.Green
    splashInfo.ProduceHeadline = "Myriad 6"
    splashInfo.ProductSubTitle = "AutoImporter"
    splashInfo.ProductName = "AutoImporter"
    splashInfo.UnderlayLogoImage = CType(My.Application.FindResource("MyriadGreenEmpty900Image"), BitmapImage)

    MainSplash = New Common6.UI.SplashScreen(splashInfo)
    ' Set False before the splash is shown, so every later restore from SplashIsTopMost keeps the
    ' splash non-topmost.
    SplashIsTopMost = False
    MainSplash.ShowModernMyriadSplash()
    MainSplash.TopMost = SplashIsTopMost
    ' Blocks until the fade-in has finished, before StartApplicationAsync begins.
    MainSplash.Dialog.WaitForFadeInToComplete()

    Dim exitCode As ExitCodesEnum = Await StartApplicationAsync()
    ' A failing step closes the splash and exits with that step's code; no main window is created.
    If exitCode <> ExitCodesEnum.Ok Then
      MainSplash.Close()
      Shutdown(exitCode)
      Exit Sub
    End If

    Dim mainWin As New MainWindow
    MainWindow = mainWin
    MainWindow.Show()
    ' Minimised after Show, so the window already exists when StartMinimized is applied.
    If AutoImporterSettings.StartMinimized Then
      mainWin.WindowState = System.Windows.WindowState.Minimized
    End If

    ' ImporterEngine is set at this point because StartApplicationAsync returns Ok only after
    ' assigning it.
    Await ImporterEngine.StartupAsync(CmdLineSilent)

    With MainSplash
      .SetCurrentAction("Ready.")
      .LoadComplete()
    End With
    ' Cleared after LoadComplete, so SetMainSplashAction must not be called after this point.
    MainSplash = Nothing

    My.Application.AppMetrics.ApplicationStartupFinished()

    ' 30000 milliseconds, so the first statistics send comes about 30 seconds after startup
    ' finishes.
    _AppTimer = New Timers.Timer(30000) With {.AutoReset = False}
    _AppTimer.Start()

    ' Not awaited, so update checks continue after startup returns.
    SetupUpdateHandler()

    DebugCode.ExitMethod()
  End Sub

  ''' <summary>
  ''' Process exit codes returned by the startup steps and passed to Shutdown. AlreadyRunning also
  ''' tells Application_Exit to skip teardown.
  ''' </summary>
  Public Enum ExitCodesEnum As Integer
    Ok = 0
    NoProfileSelected = 1
    PlayoutSettingsLoadFailed = 11
    SharedSettingsLoadFailed = 13
    NoDatabasesFound = 51
    NoDatabaseSelected = 52
    DirectoryOpenFailed = 58
    DatabaseOpenFailed = 59
    LocationFailed = 81
    LoginFailed = 91
    NotEnoughDiskSpace = 95
    AlreadyRunning = 99
  End Enum

End Class
