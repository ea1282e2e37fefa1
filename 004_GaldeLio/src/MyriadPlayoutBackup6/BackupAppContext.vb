' Holds the backup app's state in one instance reached through Current: the profile, command-line
' options, settings, directory database, backup engine and main window. Notify sends messages to
' the main window when that window implements IToaster. CloseContextAsync tears the state down. It
' awaits the engine's shutdown before the database closes, and only then clears the fields.
Namespace MyriadPlayoutBackup6
Public Class BackupAppContext

  Public Shared Property Current As New BackupAppContext

  Public Property ProfileName As String = "Profile1"
  Public Property CommandLineArgs As String()
  Public Property CommandLineSilent As Boolean
  Public Property SharedSettings As GaldeLio.MyriadDatabaseCore6.SharedSettings
  Public Property DirectoryDatabase As GaldeLio.Directory6.DirectoryDatabase
  Public Property LoggingBasePath As String
  Public Property Dispatcher As System.Windows.Threading.Dispatcher
  Public Property ApplicationInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
  ' Held as Object so that this class loads where WPF is missing (the tests run under Mono).
  Private _MainWindow As Object
  Public Property MainWindow As System.Windows.Window
    Get
      Return _MainWindow
    End Get
    Set(value As System.Windows.Window)
      _MainWindow = value
    End Set
  End Property
  Public Property BackupEngine As BackupEngine
  Public Property AppName As String
  Public Property DidHaveSettingsFile As Boolean
  Public Property DidHaveLastSyncDate As Boolean
  Public Property MeshGuid As Guid

  Public Sub Notify(text As String, icon As ToastIconTypeEnum, show As Boolean)
    ' TryCast yields Nothing when no window is set or the window lacks IToaster, and in that case
    ' the message is dropped without notice.
    Dim toaster = TryCast(MainWindow, IToaster)
    If toaster IsNot Nothing Then
      If show Then
        toaster.ShowToast(AppName, text, icon)
      Else
        toaster.HideToast()
      End If
    End If

  End Sub

  Public Async Function CloseContextAsync() As Task
    If BackupEngine IsNot Nothing Then
      Await BackupEngine.ShutdownAsync
      BackupEngine = Nothing
    End If
    If DirectoryDatabase IsNot Nothing Then
      Await DirectoryDatabase.CloseDatabaseAsync(True)
    End If

    ' Fields are cleared only after both awaits finish. AppName, MeshGuid, the DidHave flags and
    ' DirectoryDatabase keep their values.
    ProfileName = Nothing
    CommandLineArgs = Nothing
    CommandLineSilent = Nothing
    SharedSettings = Nothing
    LoggingBasePath = Nothing
    Dispatcher = Nothing
    ApplicationInfo = Nothing
    MainWindow = Nothing
  End Function

End Class
End Namespace
