' Stand-in for GaldeLio.Common6's general helpers (the GaldeLio library can't be had): members the Remote Edit Server calls.
Imports System.Globalization
Imports System.Reflection


Partial Public Module GeneralCode

  ''' <summary>The entry program's title (AssemblyTitle), else its name.</summary>
  Public Function GetApplicationTitle() As String
    Dim asm = If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly())
    Dim title = asm.GetCustomAttribute(Of AssemblyTitleAttribute)()?.Title
    Return If(String.IsNullOrEmpty(title), asm.GetName().Name, title)
  End Function

  ''' <summary>True when another process of this program's name runs in the same session.</summary>
  Public Function IsApplicationAlreadyRunning(showMessage As Boolean) As Boolean
    Dim current = Process.GetCurrentProcess()
    Dim running = Process.GetProcessesByName(current.ProcessName).Any(Function(p) p.Id <> current.Id AndAlso p.SessionId = current.SessionId)
    If running Then Append($"{current.ProcessName} is already running", DebugMode.Normal, DebugIndent.None)
    Return running
  End Function

  Public Function CheckFileExists(path As String) As Boolean
    Try
      Return Not String.IsNullOrWhiteSpace(path) AndAlso IO.File.Exists(path)
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function CheckDirectoryIsValid(path As String, silentMode As Boolean) As CheckDirectoryResultsEnum
    Try
      If String.IsNullOrWhiteSpace(path) OrElse Not IO.Path.IsPathRooted(path) Then Return CheckDirectoryResultsEnum.InvalidPath
      Dim full = IO.Path.GetFullPath(path)
      Return If(IO.Directory.Exists(full), CheckDirectoryResultsEnum.Valid, CheckDirectoryResultsEnum.ValidButMissing)
    Catch ex As Exception
      Return CheckDirectoryResultsEnum.InvalidPath
    End Try
  End Function

  Public Function ToInvariantString(value As Object) As String
    Return Convert.ToString(value, CultureInfo.InvariantCulture)
  End Function

End Module

Partial Public Class GeneralEx

  Public Shared Sub DFSDelete(fileName As String)
    IO.File.Delete(fileName)
  End Sub

  ''' <summary>True when the system drive has at least the given free bytes; a shortage is logged.</summary>
  Public Shared Function CheckAvailableSystemDiskSpace(bytes As Long, silentMode As Boolean) As Boolean
    Dim drive As New IO.DriveInfo(IO.Path.GetPathRoot(Environment.GetFolderPath(Environment.SpecialFolder.System)))
    If drive.AvailableFreeSpace >= bytes Then Return True
    Append($"Not enough disk space on {drive.Name}: {drive.AvailableFreeSpace} bytes free, {bytes} needed", DebugMode.Error, DebugIndent.None)
    Return False
  End Function

End Class

Partial Public Class ModGeneral

  ''' <summary>The value of "key&lt;separator&gt;value" in text, up to the terminator; "" when the key is missing.</summary>
  Public Shared Function GetStringSection2(text As String, key As String, separator As String, caseSensitive As Boolean, terminator As String, removeQuotes As Boolean) As String
    Dim start = If(text, "").IndexOf(key & separator, If(caseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase))
    If start < 0 Then Return ""
    start += key.Length + separator.Length
    Dim finish = text.IndexOf(terminator, start, StringComparison.Ordinal)
    Dim value = If(finish < 0, text.Substring(start), text.Substring(start, finish - start))
    Return If(removeQuotes, value.Trim(""""c), value)
  End Function

  ''' <summary>Appends "key&lt;separator&gt;value" to text, joined by the terminator.</summary>
  Public Shared Function AddStringSection2(text As String, key As String, value As String, separator As String, caseSensitive As Boolean, terminator As String) As String
    Dim section = key & separator & value
    Return If(String.IsNullOrEmpty(text), section, text & terminator & section)
  End Function

End Class


''' <summary>Registry reads.</summary>
Partial Public Class CalriDex

  Public Enum HiveConstants
    HKEY_CURRENT_USER
    HKEY_LOCAL_MACHINE
  End Enum

  Private Shared Function ReadValue(hive As HiveConstants, key As String, name As String) As Object
    Try
      Dim root = If(hive = HiveConstants.HKEY_LOCAL_MACHINE, Microsoft.Win32.Registry.LocalMachine, Microsoft.Win32.Registry.CurrentUser)
      Using k = root.OpenSubKey(key)
        Return k?.GetValue(name)
      End Using
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Shared Function ReadString(hive As HiveConstants, key As String, name As String, defaultValue As String) As String
    Dim v = ReadValue(hive, key, name)
    Return If(v Is Nothing, defaultValue, v.ToString())
  End Function

  Public Shared Function ReadDWord(hive As HiveConstants, key As String, name As String, defaultValue As Integer) As Integer
    Dim v = ReadValue(hive, key, name)
    Return If(TypeOf v Is Integer, CInt(v), defaultValue)
  End Function

End Class

Partial Public Class WebUtilitiesShared
  Public Shared ReadOnly Property SharedHttpClient As New Net.Http.HttpClient
End Class

Partial Public Class CommonShared
  Public Shared Sub SetDebugMode(mode As DebugMode)
    DebugCode.DebugMode = mode
  End Sub
End Class

''' <summary>A SQL connection; in the database replacement its Data Source is the data folder.</summary>
Partial Public Class SqlConnectionSettings

  Public Sub New(connectionString As String)
    Me.ConnectionString = connectionString
  End Sub

  Public Property ConnectionString As String

  ''' <summary>The folder a connection string names ("Data Source=folder;..." or the folder itself).</summary>
  Public Shared Function GetDataFolder(connectionString As String) As String
    For Each part In If(connectionString, "").Split(";"c)
      Dim kv = part.Split({"="c}, 2)
      If kv.Length = 2 AndAlso kv(0).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then Return kv(1).Trim()
    Next
    Return If(connectionString, "").Trim()
  End Function

End Class

Partial Public Class Profiles

  ''' <summary>Where a settings profile keeps its files.</summary>
  Public Shared Function GetProfileDirectory(profileName As String) As String
    Return IO.Path.Combine(ProfilesRoot, profileName)
  End Function

  Public Shared ReadOnly Property ProfilesRoot As String
    Get
      Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "GaldeLio", "Myriad v6", "Profiles")
    End Get
  End Property

  ''' <summary>True when more than one profile has been set up.</summary>
  Public Shared Function IsMultiProfilesEnabled() As Boolean
    Return IO.Directory.Exists(ProfilesRoot) AndAlso IO.Directory.GetDirectories(ProfilesRoot).Length > 1
  End Function

End Class

Partial Public Class ProfileDescription
  <Flags>
  Public Enum LocationTypeFlags
    UserRoaming = 1
  End Enum
End Class

Partial Public Class DatabaseDescription
  Public Enum DatabaseTypeEnum
    Playlists
    UnknownMyriad27_MediaEngine
    NewsSE
    MyriadNews
    MyriadRemote6DirectoryDatabase
  End Enum
End Class

Partial Public Class Databases

  ''' <summary>A database of the replacement is a folder under the connection's data folder.</summary>
  Public Shared Function CheckDatabaseExistsAsync(connectionString As String, databaseName As String, silentMode As Boolean) As Task(Of Boolean)
    Return Task.FromResult(Not String.IsNullOrWhiteSpace(databaseName) AndAlso IO.Directory.Exists(GetDatabaseFolder(connectionString, databaseName)))
  End Function

  Public Shared Function GetDatabaseFolder(connectionString As String, databaseName As String) As String
    Return IO.Path.Combine(SqlConnectionSettings.GetDataFolder(connectionString), databaseName)
  End Function

End Class

