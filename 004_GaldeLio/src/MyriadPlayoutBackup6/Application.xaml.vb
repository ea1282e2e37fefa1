Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadSyncCore6

Namespace MyriadPlayoutBackup6
''' <summary>
''' Starts the Playout Backup: profile (/Profile=name, /silent), shared settings, directory sign-in,
''' the backup engine with its database, settings and provider, then the main window.
''' </summary>
Partial Class Application

    Public ReadOnly Property Info As New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(Application).Assembly)

    ''' <summary>
    ''' Async Sub returns control to WPF at the first Await. The main window therefore appears only
    ''' after the profile, the directory and the database are ready.
    ''' </summary>
    Private Async Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        Dim context = BackupAppContext.Current
        context.CommandLineArgs = e.Args
        ' "/silent" matches anywhere in the arguments, ignoring case. It makes the following steps
        ' report nothing and minimizes the window.
        context.CommandLineSilent = e.Args.Any(Function(a) a.Equals("/silent", StringComparison.OrdinalIgnoreCase))
        Dim profileArg = e.Args.FirstOrDefault(Function(a) a.StartsWith("/Profile=", StringComparison.OrdinalIgnoreCase))
        ' 9 is the length of "/Profile=". For example, "/Profile=Studio2" gives "Studio2". A bare
        ' "/Profile=" leaves the profile name unchanged, and only the first such argument is used.
        If profileArg IsNot Nothing AndAlso profileArg.Length > 9 Then context.ProfileName = profileArg.Substring(9)
        context.ApplicationInfo = Info
        context.AppName = Info.ProductName
        context.Dispatcher = Dispatcher

        context.SharedSettings = New SharedSettings
        context.SharedSettings.LoadProfile(context.ProfileName, context.CommandLineSilent, If(context.CommandLineSilent, SharedSettings.LoadProfileReportingLevelFlags.None, SharedSettings.LoadProfileReportingLevelFlags.ALL))
        context.LoggingBasePath = context.SharedSettings.FileLocations.Logs
        ' The log folder is created before any component writes there.
        SharedMethods.CreateDirectory(context.LoggingBasePath, context.CommandLineSilent)

        context.DirectoryDatabase = New Directory6.DirectoryDatabase(New Directory6.ProductInfo("", "", Info.ProductName, 0))
        Await context.DirectoryDatabase.OpenDatabaseAsync()

        Dim engine As New BackupEngine(True)
        Dim database As New MyriadDatabase(Nothing, context.SharedSettings.FileLocations, context.DirectoryDatabase)
        Dim settings As New PlayoutBackupSettings
        ' The settings must be loaded first because they hold the database name tried next.
        Await settings.LoadProfileAsync(context.ProfileName, database, True, Not context.CommandLineSilent)
        Dim connectionString = context.SharedSettings.FileLocations.SqlConnectionSettings.ConnectionString
        ' If the first open fails, the user picks a database and a second open is tried. The
        ' chosen name is saved only when that second open succeeds.
        If Not Await database.OpenDatabaseAsync(settings.MyriadDatabaseName, connectionString, New OpenDatabaseParams(False, True)) Then
            settings.MyriadDatabaseName = Common6.UI.SelectDatabaseWindow.Show(Nothing, connectionString, Common6.DatabaseDescription.DatabaseTypeEnum.MyriadPlayout, "Select database",
                                                                              New Common6.UI.SelectDatabaseParams With {.SelectedDatabase = settings.MyriadDatabaseName, .AllowEditing = True})
            If Not Await database.OpenDatabaseAsync(settings.MyriadDatabaseName, connectionString, New OpenDatabaseParams(False, context.CommandLineSilent)) Then
                ' Shutdown followed by Return skips the engine and the window, so neither is
                ' created without a database.
                Shutdown()
                Return
            End If
            Await settings.SaveProfileAsync(False, True)
        End If
        ' The engine gets its database, settings and provider before the window receives the
        ' context holding it.
        engine.MyriadDatabase = database
        engine.Settings = settings
        engine.BackupProvider = New PlayoutBackupSyncProvider With {.Settings = settings, .Context = context}
        context.BackupEngine = engine

        Dim window As New MainWindow(context)
        MainWindow = window
        If context.CommandLineSilent Then window.WindowState = WindowState.Minimized
        window.Show()
        ' The engine starts only after the window is shown.
        Await engine.StartupAsync()
    End Sub

    Private Async Sub Application_Exit(sender As Object, e As ExitEventArgs) Handles Me.Exit
        ' Closes the context the startup filled in.
        Await BackupAppContext.Current.CloseContextAsync()
    End Sub

End Class
End Namespace
