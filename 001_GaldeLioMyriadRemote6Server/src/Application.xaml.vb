Imports System.Net
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports GaldeLio.Common6.Updates
Imports GaldeLio.MyriadPlayout6.Tools
Imports GaldeLio.MyriadRemote6.Core
Imports NetSparkleUpdater
Imports NetSparkleUpdater.AssemblyAccessors
Imports NetSparkleUpdater.Configurations
Imports NetSparkleUpdater.Enums
Imports NetSparkleUpdater.Interfaces
Imports NetSparkleUpdater.SignatureVerifiers
Imports NetSparkleUpdater.UI.WPF

Partial Public Class Application
  Inherits System.Windows.Application

  ''' <summary>
  ''' Change to true if you do not want to display any message boxes directly from the application.
  ''' </summary>
  Public SuppressApplicationMessageBoxes As Boolean = False
  ''' <summary>
  ''' Splash window for the startup sequence. StartApplicationAsync calls SetCurrentAction on it and
  ''' uses MainSplash.Dialog as the owner of its dialogs, so it must exist before that call. Startup
  ''' sets it back to Nothing once LoadComplete has run.
  ''' </summary>
  Public MainSplash As Common6.UI.SplashScreen
  ''' <summary>
  ''' Value that MainSplash.TopMost is restored to after each dialog that lowers it (profile and
  ''' database selection). Startup sets it to False before the splash is shown, so in this path the
  ''' restored value is False.
  ''' </summary>
  Public SplashIsTopMost As Boolean = True

  ''' <summary>
  ''' Replaced in StartApplicationAsync by the instance loaded from the chosen profile.
  ''' RunRESConfigTool reads its ports, and it is handed to the RemoteEditEngine constructor.
  ''' </summary>
  Public Property RemoteEditServerSettings As RESSettings = New RESSettings
  ''' <summary>
  ''' Assigned by OpenDirectoryDatabaseAsync even when opening failed, but not when the
  ''' security-area check fails. Startup only logs the application load when it is not Nothing.
  ''' </summary>
  Public WithEvents DirectoryDatabase As Directory6.DirectoryDatabase
  ''' <summary>
  ''' The list is also the lock object in ClearTempFiles, which runs on the timer thread. Any code
  ''' that adds paths should lock the same list.
  ''' </summary>
  Public Property TempConversionFiles As List(Of String) = New List(Of String)
  ''' <summary>
  ''' One-shot timer (AutoReset False) that its Elapsed handler restarts, so cleanup passes cannot
  ''' overlap.
  ''' </summary>
  Private WithEvents _PeriodicTimer As Timers.Timer

#Region "Periodic"

  ''' <summary>
  ''' Walks the list backwards so that RemoveAt does not shift entries that have not been visited
  ''' yet. When maxAge is zero or negative, every listed file that exists is deleted. When it is
  ''' positive, recently written files are kept. Paths no longer on disk are simply dropped from the
  ''' list. If a delete throws, the entry stays and is retried on the next pass.
  ''' </summary>
  Public Sub ClearTempFiles(maxAge As TimeSpan)
    EnterMethod2(DebugMode.Verbose, "")
    SyncLock TempConversionFiles
      For filesIndex = TempConversionFiles.Count - 1 To 0 Step -1
        Dim fileName = TempConversionFiles(filesIndex)
        If My.Computer.FileSystem.FileExists(fileName) Then
          Try
            If maxAge > TimeSpan.Zero Then
              Dim fi As New IO.FileInfo(fileName)
              ' With maxAge of one hour and a file last written 40 minutes ago, LastWriteTime + 1h
              ' is 20 minutes ahead of Now. The file is skipped and stays in the list for a later
              ' pass.
              If fi.LastWriteTime + maxAge >= Now Then Continue For
            End If
            Append($"Deleting temporary conversion file {fileName}", DebugMode.Verbose, DebugIndent.None)
            GeneralEx.DFSDelete(fileName)
            ' The entry is removed only after DFSDelete returned without throwing.
            TempConversionFiles.RemoveAt(filesIndex)
          Catch ex As Exception

          End Try
        Else
          TempConversionFiles.RemoveAt(filesIndex)
        End If
      Next
    End SyncLock
    ExitMethod2(DebugMode.Verbose, "")
  End Sub

  ''' <summary>
  ''' No SynchronizingObject is set, so this runs on a thread-pool thread. It deletes conversion
  ''' files older than one hour, then restarts the one-shot timer so the next pass is ten minutes
  ''' after this one ends.
  ''' </summary>
  Private Sub _PeriodicTimer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles _PeriodicTimer.Elapsed
    ClearTempFiles(TimeSpan.FromHours(1))
    _PeriodicTimer.Start()
  End Sub

#End Region

  ''' <summary>
  ''' Guard set at the start of ShutdownApplicationAsync. Application_Exit and any repeated shutdown
  ''' call check it, so the shutdown sequence runs at most once.
  ''' </summary>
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

    ''' <summary>
    ''' Builds a new AssemblyInfo on every access. Startup uses it to fill the splash details.
    ''' </summary>
    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

#Region "Core Myriad Objects"

  Private Const MYRIADRES6_APPINSIGHTS_CONNSTRING As String = "InstrumentationKey=00000000-0000-0000-0000-000000000000;IngestionEndpoint=https://ukwest-0.in.applicationinsights.azure.com/;LiveEndpoint=https://ukwest.livediagnostics.monitor.azure.com/"
  Private Const MYRIADRES6_RAYGUN_APIKEY As String = "YOUR_RAYGUN_API_KEY"

  ''' <summary>
  ''' Passed with MYRIADRES_PRODUCT_ID into Directory6.ProductInfo when the directory database is
  ''' opened.
  ''' </summary>
  Public Const MYRIADRES_DIRECTORY_APPNAME As String = "Myriad Remote Edit Server v6"
  Public Const MYRIADRES_PRODUCT_ID As Integer = 10109

  ''' <summary>
  ''' Case-insensitive search anywhere in the raw command line. The flag is passed to settings
  ''' loading, database checks, the disk-space check and RemoteEditEngine. When it is set,
  ''' SharedSettings.LoadProfile gets reporting level None.
  ''' </summary>
  Public CmdLineSilent As Boolean = Environment.CommandLine.IndexOf("/silent", StringComparison.InvariantCultureIgnoreCase) >= 0
  ''' <summary>
  ''' Created when the field is initialised but only initialised in Application_Startup. Both
  ''' updater PreparingToExit handlers record events through it.
  ''' </summary>
  Public AppMetrics As Common6.Metrics = New Common6.Metrics(Me, False)

  ''' <summary>
  ''' Loaded in StartApplicationAsync. The icon export and OpenDirectoryDatabaseAsync read
  ''' FileLocations from it, so both must run after that method succeeds.
  ''' </summary>
  Public Property SharedSettings As MyriadDatabaseCore6.SharedSettings

  Public LoggingBasePath As String
  ''' <summary>
  ''' AnywhereTunnelAppAvailable and AnywhereTunnelServiceExePath are set together, and only when
  ''' anywhere-service.exe is found.
  ''' </summary>
  Friend AnywhereTunnelAppAvailable As Boolean
  Friend AnywhereTunnelServiceExePath As String

#End Region


#Region "Handling"

#Region "Certificate"

  ''' <summary>
  ''' Tries five store and lookup combinations in order and stops at the first certificate found. An
  ''' expired certificate found early ends the search just as a valid one does. It returns True only
  ''' for a certificate whose NotAfter is later than now. Otherwise the user is asked whether to run
  ''' the configuration tool, and the tool's success decides the result. Any exception returns
  ''' False, which Startup turns into a NoCertificate exit.
  ''' </summary>
  Private Function ValidateCertificate() As Boolean
    EnterMethod2(DebugMode.Verbose, "")
    Try
      Dim rv As System.Security.Cryptography.X509Certificates.X509Certificate2
      Append("Checking LocalMachine by friendly name", DebugMode.Verbose, DebugIndent.None)
      rv = RESX509Certificate.FindByFriendlyName(System.Security.Cryptography.X509Certificates.StoreName.My, System.Security.Cryptography.X509Certificates.StoreLocation.LocalMachine, MyriadRemoteShared.RESX509Identity6)
      If rv Is Nothing Then
        Append("Checking LocalMachine by subject name", DebugMode.Verbose, DebugIndent.None)
        rv = RESX509Certificate.FindBySubjectName(System.Security.Cryptography.X509Certificates.StoreName.My, System.Security.Cryptography.X509Certificates.StoreLocation.LocalMachine, MyriadRemoteShared.RESX509Identity6)
      End If
      If rv Is Nothing Then
        Append("Checking LocalMachine root by friendly name", DebugMode.Verbose, DebugIndent.None)
        rv = RESX509Certificate.FindByFriendlyName(System.Security.Cryptography.X509Certificates.StoreName.Root, System.Security.Cryptography.X509Certificates.StoreLocation.LocalMachine, MyriadRemoteShared.RESX509Identity6)
      End If
      If rv Is Nothing Then
        Append("Checking LocalMachine root by subject name", DebugMode.Verbose, DebugIndent.None)
        rv = RESX509Certificate.FindBySubjectName(System.Security.Cryptography.X509Certificates.StoreName.Root, System.Security.Cryptography.X509Certificates.StoreLocation.LocalMachine, MyriadRemoteShared.RESX509Identity6)
      End If
      If rv Is Nothing Then
        Append("Checking Current User by subject name", DebugMode.Verbose, DebugIndent.None)
        rv = RESX509Certificate.FindBySubjectName(System.Security.Cryptography.X509Certificates.StoreName.My, System.Security.Cryptography.X509Certificates.StoreLocation.CurrentUser, MyriadRemoteShared.RESX509Identity6)
      End If
      If rv IsNot Nothing AndAlso rv.NotAfter > Now Then Return True
      If MessageBox.Show(String.Format(MyriadDatabaseCore6.My.Resources.RemoteResources.ValueCouldNotFindX509CertificateCreateOneNowPromptText, My.Application.Info.Title, Environment.NewLine), GetApplicationTitle(), MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
        Append("No certificate found, user declined to create one.", DebugMode.Verbose, DebugIndent.None)
        Return False
      End If
      If RunRESConfigTool() Then Return True
      Return False
    Catch ex As Exception
      AppendException2(ex)
      Return False
    Finally
      ExitMethod2(DebugMode.Verbose, "")
    End Try
  End Function

  ''' <summary>
  ''' Looks for the configuration tool beside the executing assembly and returns False if it is
  ''' absent. The tool is started with the "runas" verb and a web control port argument. The port is
  ''' WebControlPort unless ForceHttpModePort is above zero. For example, with WebControlPort 8080
  ''' and ForceHttpModePort 9000, 9000 is passed and " /usehttp" is appended. " /usehttp" is also
  ''' added whenever Azure storage is connected.
  ''' </summary>
  Friend Function RunRESConfigTool() As Boolean
    EnterMethod2(DebugMode.Verbose, "")
    Dim appPath = IO.Path.Combine(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location), MyriadRemoteShared.RESConfigAppName)
    If Not My.Computer.FileSystem.FileExists(appPath) Then
      Append($"RES configuration utility not found at {appPath}", DebugMode.Verbose, DebugIndent.None)
      ExitMethod2(DebugMode.Verbose, "")
      Return False
    End If
    Using resConfig As New Process
      With resConfig.StartInfo
        .FileName = appPath
        .Verb = "runas"
        Dim args As String = ""
        Dim control As Integer = RemoteEditServerSettings.WebControlPort
        If RemoteEditEngine.ForceHttpModePort > 0 Then control = RemoteEditEngine.ForceHttpModePort
        args = ModGeneral.AddStringSection2(args, "/addwebcontrolport", control.ToString, "=", False, " ")
        If MyriadDatabaseCore6.AzureMethods.AzureStorage.IsConnected OrElse RemoteEditEngine.ForceHttpModePort > 0 Then args &= " /usehttp"
        If My.Application.RemoteEditServerSettings.OpenTestWebControlPort Then
          Dim testControl As Integer = My.Application.RemoteEditServerSettings.TestWebControlPort
          args = ModGeneral.AddStringSection2(args, "/addtestwebcontrolport", testControl.ToString, "=", False, " ")
        End If
        .Arguments = args
        Append($"Running RESConfig '{appPath}' '{.Arguments}'", DebugMode.Verbose, DebugIndent.None)
      End With
      Try
        resConfig.Start()
        ' Blocks the calling thread, which is the UI thread during startup, until the tool exits.
        ' Only exit code 0 counts as success. A failure to start is reported and returns False.
        resConfig.WaitForExit()
        ExitMethod2(DebugMode.Verbose, $"ExitCode: {resConfig.ExitCode}")
        Return resConfig.ExitCode = 0
      Catch ex As Exception
        Dim details As String = ReportError(MyriadDatabaseCore6.My.Resources.RemoteResources.LaunchingRESConfigDidNotAllowToolToRunErrorText, ex, True)
        Console.WriteLine(details)
        ExitMethod2(DebugMode.Verbose, details)
        Return False
      End Try
    End Using
  End Function

#End Region

  ''' <summary>
  ''' Only logs the exception; it does not stop the process from terminating. Exception objects that
  ''' are not of type Exception are ignored.
  ''' </summary>
  Private Sub AppDomainUnhandledException(sender As Object, e As UnhandledExceptionEventArgs)
    Dim ex As Exception = TryCast(e.ExceptionObject, Exception)
    If ex IsNot Nothing Then
      AppendException(DebugCode.DebugMode, ex)
    End If
  End Sub

#End Region


#Region "NetSparkle"

  ''' <summary>
  ''' Created, and disposed when recreated, by SetupUpdateHandler. It stays Nothing when updates are
  ''' disabled.
  ''' </summary>
  Friend WithEvents SparkleHandler As SparkleUpdater

  ''' <summary>
  ''' Records a metrics event before the updater exits the application to install an update.
  ''' </summary>
  Private Sub SparkleHandler_PreparingToExit(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles SparkleHandler.PreparingToExit
    AppMetrics.TrackEvent("ExitForAutomaticUpdate")
  End Sub

  ''' <summary>
  ''' Updater configuration stored in the registry. The path is the shared HKCU key from
  ''' ToolsSharedSettings plus "\AutoUpdate", and ApplicationName is a fixed string rather than the
  ''' assembly title.
  ''' </summary>
  Private Class SparkleCalriDexConfiguration
    Inherits RegistryConfiguration

    Public Sub New(referenceAssembly As String)
      MyBase.New(New AssemblyReflectionAccessor(referenceAssembly))
      ApplicationName = "Myriad Playout Support Applications v6"
    End Sub

    Public Overrides Function BuildRegistryPath() As String
      Return ToolsSharedSettings.SharedHkcuRegistryKey & "\AutoUpdate"
    End Function
  End Class

#End Region


  ''' <summary>
  ''' Open directory database using app code and bring up login dialog.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Async Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup

    ' The theme is applied before any window is created, so the splash, dialogs and main window
    ' all pick it up.
    Common6.UI.TelerikMethods.SetTheme(Common6.UI.TelerikMethods.ThemeEnum.Dark, My.Application.Resources.MergedDictionaries)

    InitDebug(Environment.GetCommandLineArgs.ToList)
    EnterMethod()

    ' Exits with AlreadyRunning, which Application_Exit recognises and skips the shutdown sequence
    ' for.
    If IsApplicationAlreadyRunning(False) Then
      Shutdown(ExitCodesEnum.AlreadyRunning)
      Exit Sub
    End If

    ' Reads "/ForceHttpModePort=N" from the command line. A missing or non-numeric value makes Val
    ' return 0, which means certificate mode. For example, "/ForceHttpModePort=8081" gives 8081,
    ' and certificate validation below is skipped. A value outside Integer range makes CInt throw.
    RemoteEditEngine.ForceHttpModePort = CInt(Val(ModGeneral.GetStringSection2(Environment.CommandLine, "/ForceHttpModePort", "=", False, " ", True)))

    If RemoteEditEngine.ForceHttpModePort = 0 AndAlso Not ValidateCertificate() Then
      Shutdown(ExitCodesEnum.NoCertificate)
      Exit Sub
    End If

    'Apply license key for Toolkit - remove if you don't want to use it
    Xceed.Wpf.Toolkit.Licenser.LicenseKey = "YOUR-XCEED-LICENSE-KEY"

    ' Registered only after the certificate check, so exceptions before this point are not logged
    ' by this handler.
    AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf AppDomainUnhandledException

    Append("Setting library debug modes", DebugMode.Verbose, DebugIndent.None)
    ' Every referenced library gets the same SharedConfig, so their debug output follows the
    ' application's debug settings.
    Common6.CommonShared.SetDebugMode(SharedConfig)
    Common6.UI.CommonUIShared.SetDebugMode(SharedConfig)
    Directory6.UI.DirectoryUIShared.SetDebugMode(SharedConfig)
    Multimedia6.MultimediaCoreShared.SetDebugMode(SharedConfig)
    Multimedia6.UI.MultimediaUIShared.SetDebugMode(SharedConfig)
    MyriadMediaEngineCore6.UI.MediaEngCoreUIShared.SetDebugMode(SharedConfig)
    MyriadDatabaseCore6.UI.DbCoreUIShared.SetDebugMode(SharedConfig)
    MyriadPlayoutCore6.UI.PlayoutCoreUIShared.SetDebugMode(SharedConfig)
    MyriadRemote6.Core.MyriadRemoteShared.SetDebugMode(SharedConfig)

    ' 512L * 1024 * 1024 is 536,870,912 bytes (512 MiB) of required free system disk space,
    ' computed as Long.
    If Not GeneralEx.CheckAvailableSystemDiskSpace(512L * 1024 * 1024, CmdLineSilent) Then
      ShutDown(ExitCodesEnum.NotEnoughDiskSpace)
      Exit Sub
    End If

    AppMetrics.InitializeApplication(New Common6.Metrics.InitMetricsParams(MYRIADRES6_APPINSIGHTS_CONNSTRING, MYRIADRES6_RAYGUN_APIKEY, True))
    Common6.Metrics.InitializeLiveMetrics(New Common6.Metrics.InitLiveMetricsParams(MYRIADRES6_APPINSIGHTS_CONNSTRING, "YOUR_LIVE_METRICS_API_KEY"))
    Common6.Metrics.SetRaygunUserId(My.Computer.Name)

    ' The splash is built from this assembly's info. SplashIsTopMost is set to False before
    ' showing it, so later modal dialogs are not hidden behind it.
    Dim splashInfo = Common6.UI.SplashScreen.SplashInfoClass.GetFromVbAssembly(Info)
    splashInfo.ProductColorHigh = System.Windows.Media.Colors.ForestGreen
    splashInfo.ProductColorLow = System.Windows.Media.Colors.Green
    splashInfo.ProduceHeadline = "Myriad 6"
    splashInfo.ProductSubTitle = "Remote Edit Server"
    splashInfo.ProductName = "Remote Edit Server"
    splashInfo.UnderlayLogoImage = DirectCast(My.Application.FindResource("MyriadGreenEmpty900Image"), BitmapImage)
    MainSplash = New Common6.UI.SplashScreen(splashInfo)
    SplashIsTopMost = False
    MainSplash.ShowModernMyriadSplash()
    MainSplash.TopMost = SplashIsTopMost
    ' Waits for the fade-in to finish before StartApplicationAsync starts updating the splash text
    ' and opening dialogs owned by it.
    MainSplash.Dialog.WaitForFadeInToComplete()

    Dim exitCode = Await StartApplicationAsync()

    ' Any non-zero code closes the splash and shuts down. Because the code is not AlreadyRunning,
    ' Application_Exit still runs ShutdownApplicationAsync, which tolerates
    ' RemoteEditEngine.Current being Nothing.
    If exitCode <> 0 Then
      MainSplash.Close()
      Shutdown(exitCode)
      Exit Sub
    End If

    Dim iconsExportVersion As Version = Nothing
    If Not Version.TryParse(My.Settings.LastIconsExportVersion, iconsExportVersion) OrElse
       My.Application.Info.Version > iconsExportVersion Then
      Await MyriadNewsDatabaseCore6.LegacyMyriad4.MyriadNewsDatabase4.CopyNewsCategoryIconsTo(IO.Path.Combine(SharedSettings.FileLocations.News, "Icons"))
      Await MyriadNewsDatabaseCore6.Database.NewsDatabase.ExportNewsCategoryIconsToFolder(IO.Path.Combine(SharedSettings.FileLocations.News, "Icons"))
      My.Settings.LastIconsExportVersion = My.Application.Info.Version.ToString
      Try
        My.Settings.Save()
      Catch ex As Exception
      End Try
    End If

    ' A failure to open the directory database is reported, but startup continues without it.
    Try
      Await OpenDirectoryDatabaseAsync()
    Catch ex As Exception
      ReportError(MyriadDatabaseCore6.My.Resources.DatabaseResources.OpeningTheDirectoryDatabaseErrorText, ex, False)
    End Try

    ' The main window is shown before the engine is created. The splash then reports Ready and is
    ' released.
    Dim w As New MainWindow
    MainWindow = w
    w.ShowInTaskbar = True
    MainWindow.Show()
    With MainSplash
      .SetCurrentAction(Localisation.My.Resources.GeneralResources.ReadyFullStopText)
      .LoadComplete()
    End With
    MainSplash = Nothing

    ' The engine is bound to the UI thread's dispatcher and becomes the shared Current instance
    ' that ShutdownApplicationAsync later shuts down. It is given to the window before StartAsync
    ' runs.
    RemoteEditEngine.Current = New RemoteEditEngine(System.Windows.Threading.Dispatcher.CurrentDispatcher, RemoteEditServerSettings, CmdLineSilent)
    w.RemoteEditEngine = RemoteEditEngine.Current
    If DirectoryDatabase IsNot Nothing Then Await DirectoryDatabase.LogApplicationLoadedAsync(My.Application.Info, True)
    Await RemoteEditEngine.Current.StartAsync()

    ' 10 * 60 * 1000 = 600,000 ms, so the first temp-file cleanup runs ten minutes after startup.
    _PeriodicTimer = New Timers.Timer(10 * 60 * 1000) With {.AutoReset = False}
    _PeriodicTimer.Start()


#Region "Update handler"

    ' SetupUpdateHandler is an Async Sub, so startup does not wait for it. It reports its own
    ' errors.
    SetupUpdateHandler()

#End Region

    ExitMethod()
  End Sub

  ''' <summary>
  ''' Returns False when the default database cannot be opened, and also when the security-area
  ''' check fails. In the second case it returns before DirectoryDatabase is assigned. After a
  ''' successful open, it makes sure at least one login-enabled contact exists by creating one for
  ''' the current Windows login when the count is zero or less. Exceptions are rethrown to the
  ''' caller.
  ''' </summary>
  Private Async Function OpenDirectoryDatabaseAsync() As Task(Of Boolean)

    Try
      Dim pi As New Directory6.ProductInfo("NoLicense", "NOPSQUID", MYRIADRES_DIRECTORY_APPNAME, MYRIADRES_PRODUCT_ID)

      Dim newDatabase = New Directory6.DirectoryDatabase(pi)
      Dim opened As Boolean
      With newDatabase
        ' Uses the profile that StartApplicationAsync saved into My.Settings.LastProfile, so that
        ' method must have run first.
        .LoadProfile(My.Settings.LastProfile, False)

        ' We read the configured connection string from fileLocations.
        .SqlConnectionSettings = New Common6.SqlConnectionSettings(SharedSettings.FileLocations.SqlConnectionSettings.ConnectionString)
        ' The custom name is used only when the flag is set and the name is non-empty. In VB,
        ' Nothing compares as "", so Nothing also fails the "> ''" test.
        If SharedSettings.FileLocations.UseCustomDirectoryName AndAlso
         SharedSettings.FileLocations.CustomDirectoryName > "" Then
          newDatabase.DatabaseName = SharedSettings.FileLocations.CustomDirectoryName
        End If

        opened = Await .OpenDefaultDatabaseAsync(True, CmdLineSilent)
        If opened Then
          Dim res As MyriadMediaEngineCore6.ExitCodesEnum = Await MyriadDatabaseCore6.DbCoreShared.CheckDirectoryAppSecurityAreas(newDatabase, CmdLineSilent)
          If res <> MyriadMediaEngineCore6.ExitCodesEnum.Ok Then Return False
          Dim loginEnabledCount = Await .ReadNumberLoginEnabledContactsAsync(True, False)
          If loginEnabledCount <= 0 Then
            Await .CreateContactForWindowsLoginAsync(False)
          End If
        End If
      End With

      DirectoryDatabase = newDatabase
      Return opened
    Catch ex As Exception
      Throw
    End Try

  End Function

  ''' <summary>
  ''' Runs the startup steps in order: settings upgrade, profile choice, local folder, the three
  ''' settings objects with a settings-window fallback, tunnel executable lookup, and database
  ''' choice. It returns Ok only when every step succeeds. Each refusal maps to its own
  ''' ExitCodesEnum value.
  ''' </summary>
  Private Async Function StartApplicationAsync() As Task(Of ExitCodesEnum)
    If My.Settings.UpgradeRequired Then
      Try
        My.Settings.Upgrade()
        My.Settings.UpgradeRequired = False
        My.Settings.Save()
      Catch ex As Exception
      End Try
    End If

    MainSplash.SetCurrentAction(Localisation.My.Resources.GeneralResources.SelectingProfileEllipsisText)

    ' A "/Profile=name" argument takes priority. Without it, single-profile setups use "Profile1"
    ' and multi-profile setups ask the user.
    Dim profileName = ModGeneral.GetStringSection2(Environment.CommandLine, "/Profile", "=", False, " ", True)
    If profileName = "" Then
      If Not Common6.Profiles.IsMultiProfilesEnabled Then
        profileName = "Profile1"
      Else
        Dim spp As New Common6.UI.SelectProfileParams With {.SelectedProfileName = My.Settings.LastProfile}
        MainSplash.TopMost = False
        profileName = Common6.UI.SelectProfileWindow.Show(MainSplash.Dialog, Common6.ProfileDescription.LocationTypeFlags.UserRoaming, Nothing, spp)
        If profileName = "" Then
          ExitMethod("No profile selected")
          Return ExitCodesEnum.NoProfileSelected
        End If
        ' The dialog's return value is only checked for cancellation; the chosen name is read from
        ' spp.SelectedProfileName.
        profileName = spp.SelectedProfileName
        MainSplash.TopMost = SplashIsTopMost
      End If
    End If

    My.Settings.LastProfile = profileName
    Try
      My.Settings.Save()
    Catch ex As Exception

    End Try

    ' Failing to create the profile's local files folder returns the same code as cancelling the
    ' profile choice.
    If Not SharedMethods.CreateDirectory(MyriadMediaEngineCore6.MediaEngCoreShared.GetMyriadLocalFilesDirectory(profileName, MyriadMediaEngineCore6.MediaEngCoreShared.MyriadVersionEnum.v6), CmdLineSilent) Then
      ExitMethod("No profile selected")
      Return ExitCodesEnum.NoProfileSelected
    End If

    MainSplash.SetCurrentAction(MyriadDatabaseCore6.My.Resources.DatabaseResources.LoadingSharedSettingsEllipsisText)
    SharedSettings = New MyriadDatabaseCore6.SharedSettings
    Dim res = SharedSettings.LoadProfile(profileName, False, If(CmdLineSilent, MyriadDatabaseCore6.SharedSettings.LoadProfileReportingLevelFlags.None, MyriadDatabaseCore6.SharedSettings.LoadProfileReportingLevelFlags.All))
    Dim resSettings As New RESSettings
    ' If the RES settings cannot be loaded, the defaults are saved so that the profile has a
    ' settings file afterwards.
    If Not resSettings.LoadProfile(profileName, CmdLineSilent) Then
      resSettings.SaveProfile()
    End If
    RemoteEditServerSettings = resSettings
    RemoteEditServerSettings.LoggingLevel = CType(My.Settings.LoggingLevel, RemoteLogging.LoggingLevelEnum)
    ToolsSharedSettings.Current.LoadProfile(profileName, CmdLineSilent)

    ' Only Success and SuccessCreatedNew are accepted. Any other result opens the settings window
    ' with the live SharedSettings and freshly loaded RES and tools settings. If the dialog result
    ' is not True, startup aborts with SharedSettingsLoadFailed. Otherwise all three settings
    ' objects are reloaded from the profile, and the reloaded result is not checked again.
    If res <> MyriadDatabaseCore6.SharedSettings.LoadSettingsResultEnum.Success AndAlso
       res <> MyriadDatabaseCore6.SharedSettings.LoadSettingsResultEnum.SuccessCreatedNew Then
      Dim tempSS As New MyriadDatabaseCore6.SharedSettings
      tempSS.LoadProfile(My.Application.SharedSettings.ProfileName, False, MyriadDatabaseCore6.SharedSettings.LoadProfileReportingLevelFlags.All)

      Dim tempRESS As New RESSettings
      tempRESS.LoadProfile(My.Application.SharedSettings.ProfileName, False)

      Dim tempPSS As New ToolsSharedSettings
      tempPSS.LoadProfile(My.Application.SharedSettings.ProfileName, False)

      Dim configWindow As New RESSettingsWindow(SharedSettings, tempRESS, tempPSS)
      If Not configWindow.ShowDialog = True Then
        ExitMethod("failed to SharedSettings.LoadProfile")
        Return ExitCodesEnum.SharedSettingsLoadFailed
      End If
      res = SharedSettings.LoadProfile(profileName, False, If(CmdLineSilent, MyriadDatabaseCore6.SharedSettings.LoadProfileReportingLevelFlags.None, MyriadDatabaseCore6.SharedSettings.LoadProfileReportingLevelFlags.All))
      resSettings.LoadProfile(profileName, CmdLineSilent)
      ToolsSharedSettings.Current.LoadProfile(My.Application.SharedSettings.ProfileName, False)
    End If

    LoggingBasePath = SharedSettings.FileLocations.GetLogPath(MyriadDatabaseCore6.SharedSettings.FileLocationsClass.LogPathTypeEnum.SharedAppData)

    ' The tunnel folder is read from an HKLM registry value, falling back to Tools\AnywhereService
    ' under the application folder. The executable's existence decides whether the tunnel is
    ' available.
    Dim appLocation As String = CalriDex.ReadString(CalriDex.HiveConstants.HKEY_LOCAL_MACHINE, "SOFTWARE\GaldeLio\Tools\Myriad v6\AnywhereTunnel", "AppLocation", "")
    If String.IsNullOrWhiteSpace(appLocation) Then
      appLocation = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Tools", "AnywhereService")
    End If
    Dim sshHelperAppPath = System.IO.Path.Combine(appLocation, "anywhere-service.exe")
    If CheckFileExists(sshHelperAppPath) Then
      AnywhereTunnelServiceExePath = sshHelperAppPath
      AnywhereTunnelAppAvailable = True
    End If

    With SharedSettings.FileLocations
      Dim singleDatabaseName = ""

      ' The saved database name is used only if that database still exists on the configured SQL
      ' server. Otherwise the user must pick one, and the pick is saved so the next start skips
      ' the prompt.
      If RemoteEditServerSettings.SingleDatabaseName > "" Then
        MainSplash.SetCurrentAction(String.Format(MyriadDatabaseCore6.My.Resources.DatabaseResources.CheckingDatabaseInSettingsExistsEllipsisText, RemoteEditServerSettings.SingleDatabaseName))
        If Await Common6.Databases.CheckDatabaseExistsAsync(.SqlConnectionSettings.ConnectionString, RemoteEditServerSettings.SingleDatabaseName, CmdLineSilent) Then
          singleDatabaseName = RemoteEditServerSettings.SingleDatabaseName
        End If
      End If

      If singleDatabaseName = "" Then
        MainSplash.TopMost = False
        MainSplash.SetCurrentAction(MyriadDatabaseCore6.My.Resources.DatabaseResources.AskingUserToSelectDatabaseEllipsisText)

        Dim sdbp As New Common6.UI.SelectDatabaseParams With {.AllowEditing = True}
        singleDatabaseName = Common6.UI.SelectDatabaseWindow.Show(MainSplash.Dialog, SharedSettings.FileLocations.SqlConnectionSettings.ConnectionString, Common6.DatabaseDescription.DatabaseTypeEnum.Playlists, "Select database", sdbp)
        If singleDatabaseName = "" Then
          ExitMethod("User didn't select a database")
          Return ExitCodesEnum.NoDatabaseSelected
        End If
        MainSplash.TopMost = SplashIsTopMost

        RemoteEditServerSettings.SingleDatabaseName = singleDatabaseName
        RemoteEditServerSettings.SaveProfile()
      End If
    End With

    Return ExitCodesEnum.Ok
  End Function

  ''' <summary>
  ''' Runs once per process because of the ExitInProgress guard. It saves user settings, closes the
  ''' main window, and stops the task manager, whose errors are logged without aborting. It then
  ''' shuts the engine down before deleting all temp files, writes a final log entry, flushes logs
  ''' and calls Shutdown with exitCode.
  ''' </summary>
  Friend Async Function ShutdownApplicationAsync(exitCode As ExitCodesEnum, remoteShutdownRequest As Boolean) As Task
    EnterMethod2(DebugMode.Verbose, "")

    If ExitInProgress Then
      ExitMethod2(DebugMode.Verbose, "Exit already in progress")
      Exit Function
    End If
    ExitInProgress = True

    ' LoggingLevel is persisted here so that StartApplicationAsync can restore it into
    ' RemoteEditServerSettings on the next start.
    My.Settings.ShowTrayPopup = True
    My.Settings.LoggingLevel = My.Application.RemoteEditServerSettings.LoggingLevel
    Try
      My.Settings.Save()
    Catch ex As Exception
    End Try

    If MainWindow IsNot Nothing Then MainWindow.Close()
    Try
      RemoteEditEngine.Current?.TaskManager?.Shutdown()
    Catch ex As Exception
      AppendException2(ex)
    End Try
    If RemoteEditEngine.Current IsNot Nothing Then
      Await RemoteEditEngine.Current.ShutdownAsync
    End If

    ' TimeSpan.Zero makes ClearTempFiles delete every listed file that still exists, whatever its
    ' age.
    ClearTempFiles(TimeSpan.Zero)

    RemoteEditEngine.Current?.SharedLogging?.Add(MyriadMediaEngineCore6.AppLogItemStruct.SourceTypeEnum.Playlist, Localisation.My.Resources.GeneralResources.ClosedFinalTidyupCompleteText)
    ' writes to log and doesn't return until flushed
    ExitMethod2(DebugMode.Verbose, "")
    ' Runs after ExitMethod2 so that the exit trace is included in the flushed output.
    FlushAsyncLogs()

    Try
      My.Application.Shutdown(exitCode)
    Catch ex As Exception
    End Try
  End Function

  Private Async Sub Application_Exit(sender As Object, e As ExitEventArgs) Handles Me.Exit
    ' Nothing was started for AlreadyRunning. The ExitInProgress check covers the Exit event
    ' raised by the Shutdown call at the end of ShutdownApplicationAsync.
    If e.ApplicationExitCode = ExitCodesEnum.AlreadyRunning Then Exit Sub
    If ExitInProgress Then Exit Sub
    Await ShutdownApplicationAsync(ExitCodesEnum.Ok, False)
  End Sub

#Region "Auto Update Handling"


  ''' <summary>
  ''' Disposes any earlier handler so the method can be called again. When updates are disabled it
  ''' returns with SparkleHandler left as Nothing. All failures inside the Try are reported rather
  ''' than thrown.
  ''' </summary>
  Friend Async Sub SetupUpdateHandler()
    If SparkleHandler IsNot Nothing Then
      SparkleHandler.Dispose()
      SparkleHandler = Nothing
    End If

    Dim updatesSettings As MyriadDatabaseCore6.MyriadUpdateSettings = ToolsSharedSettings.Current.Updates

    If Not updatesSettings.Settings.IsEnabled Then Exit Sub

    Try

      Const productId As String = "00000000-0000-0000-0000-000000000000"
      Dim sparkleAppUrl = updatesSettings.Settings.GetAppCastUrl(productId)
      ' The appcast URL depends on the IncludeAlpha and IncludeBeta flags. Updates are checked in
      ' strict DSA mode against "NetSparkle_DSA.pub", and state is stored through the registry
      ' configuration class above.
      SparkleHandler = New SparkleUpdater(sparkleAppUrl, New DSAChecker(SecurityMode.Strict, Nothing, "NetSparkle_DSA.pub")) With {
                .Configuration = New SparkleCalriDexConfiguration(Nothing)}

      ' The icon is taken from the entry assembly's file and disposed once converted to an
      ' ImageSource. In the dark theme, each updater window is recoloured and brought to the
      ' front.
      Using appIcon As Drawing.Icon = Drawing.Icon.ExtractAssociatedIcon(Reflection.Assembly.GetEntryAssembly().ManifestModule.FullyQualifiedName)
        Dim uiFac = New UIFactory(IconUtilities.ToImageSource(appIcon))
        If Common6.UI.TelerikMethods.Current.IsDarkTheme Then
          uiFac.ProcessWindowAfterInit = Sub(win, factory)
                                           MyriadMediaEngineCore6.UI.MediaEngCoreUIShared.SetWindowColors(win)
                                           Try
                                             win.Activate()
                                             win.Focus()
                                           Catch ex As Exception

                                           End Try
                                         End Sub
        End If
        SparkleHandler.UIFactory = uiFac
      End Using
      SparkleHandler.ShowsUIOnMainThread = False

      SparkleHandler.SecurityProtocolType = SecurityProtocolType.Tls12

      ' Happens before the settings are configured. Both flags are turned on to build a URL
      ' covering every track, then reset, and the helper reports which track holds the running
      ' version. For example, a Beta result leaves IncludeAlpha False and IncludeBeta True. An
      ' Invalid result leaves both flags False. The URL is rebuilt afterwards from the saved
      ' flags.
      If Not updatesSettings.IsSettingsConfigured Then
        updatesSettings.Settings.IncludeAlpha = True
        updatesSettings.Settings.IncludeBeta = True
        SparkleHandler.AppCastUrl = updatesSettings.Settings.GetAppCastUrl(productId)
        updatesSettings.Settings.IncludeAlpha = False
        updatesSettings.Settings.IncludeBeta = False
        Dim trackReturned = Await NetSparkleHelper.CheckForCurrentVersionTrackInAppCast(My.Application.Info.Version, SparkleHandler)
        If trackReturned <> NetSparkleHelper.CheckTrackResultEnum.Invalid Then
          ' Relies on the enum's numeric order: any frequency below OnStartResultsImmediately is
          ' raised to it.
          If updatesSettings.Settings.CheckFrequency < CheckFrequencyEnum.OnStartResultsImmediately Then updatesSettings.Settings.CheckFrequency = CheckFrequencyEnum.OnStartResultsImmediately
          updatesSettings.Settings.IncludeAlpha = trackReturned = NetSparkleHelper.CheckTrackResultEnum.Alpha
          updatesSettings.Settings.IncludeBeta = trackReturned = NetSparkleHelper.CheckTrackResultEnum.Beta
        End If
        ToolsSharedSettings.Current.SaveProfile()
        SparkleHandler.AppCastUrl = updatesSettings.Settings.GetAppCastUrl(productId)
      End If

      ' Never does nothing. OnStartResultsImmediately does one quiet check and shows the UI only
      ' when an update is available. Every other value starts the library's background check loop
      ' with the interval from settings.
      Select Case updatesSettings.Settings.CheckFrequency
        Case CheckFrequencyEnum.Never
          ' no need to do anything
        Case CheckFrequencyEnum.OnStartResultsImmediately
          Dim rv = Await SparkleHandler.CheckForUpdatesQuietly(False)
          If rv.Status = UpdateStatus.UpdateAvailable Then SparkleHandler.ShowUpdateNeededUI(False)
        Case Else
          SparkleHandler.StartLoop(True, True, updatesSettings.Settings.GetCheckFrequencyInterval)
      End Select

    Catch ex As Exception
      ReportError(String.Format(Localisation.My.Resources.GeneralResources.CheckingTheUpdatesServerForAnyUpdatesForValueText, My.Application.Info.ProductName), ex, False)
    End Try

  End Sub

  ''' <summary>
  ''' Records the same metric as the synchronous PreparingToExit handler and completes at once.
  ''' </summary>
  Private Async Function SparkleHandler_PreparingToExitAsync(sender As Object, e As System.ComponentModel.CancelEventArgs) As Task Handles SparkleHandler.PreparingToExitAsync
    AppMetrics.TrackEvent("ExitForAutomaticUpdate")
    Await Task.CompletedTask
  End Function

  ''' <summary>
  ''' Dispatcher.Invoke runs ShutdownApplicationAsync on the UI thread and returns its Task, which
  ''' is then awaited. Any failure is swallowed so the final shutdown below still runs.
  ''' </summary>
  Private Async Function SparkleHandler_CloseApplicationAsync() As Task Handles SparkleHandler.CloseApplicationAsync

    Try
      ' The shutdown sets ExitInProgress itself and closes MainWindow; it runs on the UI thread.
      Await Dispatcher.Invoke(Function() ShutdownApplicationAsync(ExitCodesEnum.Ok, False))
    Catch ex As Exception
    End Try

    ' Queued on the dispatcher so it runs after this handler. Application_Exit then sees
    ' ExitInProgress and does nothing more.
    Dispatcher.InvokeAsync(Sub() Shutdown())

  End Function

#End Region

  ''' <summary>
  ''' Values passed to Shutdown become the process exit code. AlreadyRunning is special-cased in
  ''' Application_Exit, and Ok (0) is the only StartApplicationAsync result that lets startup
  ''' continue.
  ''' </summary>
  Public Enum ExitCodesEnum As Integer
    Ok = 0
    NoProfileSelected = 1
    PlayoutSettingsLoadFailed = 11
    SharedSettingsLoadFailed = 13
    LoadMediaEngineFailed = 21
    NoDatabasesFound = 51
    NoDatabaseSelected = 52
    DatabaseOpenFailed = 59
    LocationFailed = 81
    LoginFailed = 91
    NotEnoughDiskSpace = 95
    AlreadyRunning = 99
    NoCertificate = 100
  End Enum

End Class
