Imports System.Windows
Imports GaldeLio.MyriadDatabaseCore6
Imports NetSparkleUpdater

''' <summary>
''' Myriad OCP. Start: /Profile=name picks the profile (Profile1 by default), /silent shows no
''' messages and starts minimised, /ForceStandardMode runs every station in standard mode. The
''' profile's shared settings, the directory sign-in, the database, OcpSettings and the stations
''' are loaded and started before the main window opens; ShutdownApplicationAsync stops them.
''' </summary>
Partial Public Class Application
    Inherits System.Windows.Application

    ''' <summary>
    ''' Passed to Shutdown as the process exit code; every startup failure uses StartupFailed.
    ''' </summary>
    Public Enum ExitCodesEnum
        Ok = 0
        StartupFailed = 1
    End Enum

    Public CmdLineSilent As Boolean = False

    Public Property ForceStandardMode As Boolean
    Public Property SharedSettings As SharedSettings
    Public Property MyriadDatabase As MyriadDatabase
    Public Property OcpSettings As OcpSettings
    Public Property OcpEngine As OcpEngine
    Public WithEvents DirectoryDatabase As Directory6.DirectoryDatabase
    Friend SparkleHandler As SparkleUpdater

    Private _ExitInProgress As Boolean
    Public Property ExitInProgress As Boolean
        Get
            Return _ExitInProgress
        End Get
        Friend Set(value As Boolean)
            _ExitInProgress = value
        End Set
    End Property

    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            ' Builds a new AssemblyInfo on each access from the executing assembly; its
            ' ProductName identifies the program for the directory sign-in.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

    ''' <summary>The value of a /name=value argument, or Nothing.</summary>
    Private Shared Function GetArgument(args As String(), name As String) As String
        Dim prefix = "/" & name & "="
        ' The prefix is matched without regard to case and surrounding quotes are stripped, so
        ' /profile="Studio B" gives Studio B; the first match wins, and no match gives Nothing.
        Return args.Where(Function(a) a.StartsWith(prefix, StringComparison.OrdinalIgnoreCase)).Select(Function(a) a.Substring(prefix.Length).Trim(""""c)).FirstOrDefault
    End Function

    Private Async Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        DebugCode.EnterMethod()
        Dim args = e.Args
        CmdLineSilent = args.Any(Function(a) a.Equals("/silent", StringComparison.OrdinalIgnoreCase))
        ForceStandardMode = args.Any(Function(a) a.Equals("/ForceStandardMode", StringComparison.OrdinalIgnoreCase))
        Dim profileName = If(GetArgument(args, "Profile"), "Profile1")
        ' Keeps the application alive while startup awaits with no window open; only an explicit
        ' Shutdown ends it.
        ShutdownMode = ShutdownMode.OnExplicitShutdown

        Try
            SharedSettings = New SharedSettings
            SharedSettings.LoadProfile(profileName, CmdLineSilent, SharedSettings.LoadProfileReportingLevelFlags.All)
            DirectoryDatabase = New Directory6.DirectoryDatabase(New Directory6.ProductInfo("", "", Info.ProductName, 0))
            ' Startup fails if either step fails; OrElse means the sign-in isn't tried when the
            ' database can't be opened.
            If Not Await DirectoryDatabase.OpenDefaultDatabaseAsync(True, CmdLineSilent) OrElse Not Await DirectoryDatabase.SignInWindowsUserAsync() Then
                Shutdown(ExitCodesEnum.StartupFailed)
                Return
            End If

            OcpSettings = New OcpSettings
            Await OcpSettings.LoadProfileAsync(SharedSettings.ProfileName, CmdLineSilent)
            MyriadDatabase = New MyriadDatabase(Me, SharedSettings.FileLocations, DirectoryDatabase)
            Dim connectionString = SharedSettings.FileLocations.SqlConnectionSettings.ConnectionString
            ' If the profile's database won't open, the user picks one; if that also fails to
            ' open, startup ends, and if it opens, the choice is saved to the profile.
            If Not Await MyriadDatabase.OpenDatabaseAsync(OcpSettings.InitialDatabase, connectionString, New OpenDatabaseParams(True, True)) Then
                OcpSettings.InitialDatabase = Common6.UI.SelectDatabaseWindow.Show(Nothing, connectionString, Common6.DatabaseDescription.DatabaseTypeEnum.MyriadPlayout, "Select database",
                                                                                   New Common6.UI.SelectDatabaseParams With {.SelectedDatabase = OcpSettings.InitialDatabase, .AllowEditing = True})
                If Not Await MyriadDatabase.OpenDatabaseAsync(OcpSettings.InitialDatabase, connectionString, New OpenDatabaseParams(True, CmdLineSilent)) Then
                    Shutdown(ExitCodesEnum.StartupFailed)
                    Return
                End If
                OcpSettings.SaveProfile()
            End If
            ' The profile's stations are read from the database, which is open only now.
            Await OcpSettings.ReadStationsAsync(CmdLineSilent)

            OcpEngine = New OcpEngine
            ' The engine starts with the stations before the main window opens.
            Await OcpEngine.StartAsync(MyriadDatabase, OcpSettings.Stations, ForceStandardMode, CmdLineSilent)

            MyriadPlayout6.Tools.ToolsSharedSettings.Current.LoadProfile(SharedSettings.ProfileName, CmdLineSilent)
            ' The update feed address comes from the Tools shared settings, and updates are
            ' checked in strict DSA signature mode against the named public key file.
            SparkleHandler = New SparkleUpdater(MyriadPlayout6.Tools.ToolsSharedSettings.Current.Updates.Settings.GetAppCastUrl("MyriadOCP6"), New SignatureVerifiers.DSAChecker(Enums.SecurityMode.Strict, Nothing, "NetSparkle_DSA.pub"))
        Catch ex As Exception
            ' Any exception during startup ends with StartupFailed, and the main window is never
            ' shown.
            DebugCode.ReportError("Starting Myriad OCP", ex, CmdLineSilent)
            Shutdown(ExitCodesEnum.StartupFailed)
            Return
        End Try
        ShowMainWindow()
        DebugCode.ExitMethod()
    End Sub

    Public Async Function ShutdownApplicationAsync(exitCode As ExitCodesEnum, silentMode As Boolean) As Task
        ' Set first, so other code can tell that an exit is under way.
        ExitInProgress = True
        ' Stopping the engine runs on a pool thread, so the UI thread isn't blocked while the
        ' stations stop.
        Await Task.Run(Sub() OcpEngine?.Stop())
        SparkleHandler?.Dispose()
        Shutdown(exitCode)
    End Function

End Class
