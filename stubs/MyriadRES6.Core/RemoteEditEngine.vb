' Stand-in for GaldeLio.MyriadRemote6.Core's RemoteEditEngine (the remote edit engine can't be had): it
' opens the profile's single database, makes its staging folder, runs the task manager, and logs to its shared log; its
' network side (the web control service users connect to) is not available, so starting reports that
' no users can connect and there are never any connections.
Imports System.Collections.ObjectModel
Imports System.Windows.Threading
Imports GaldeLio.MyriadDatabaseCore6
Imports GaldeLio.MyriadDatabaseCore6.MyriadTasks
Imports GaldeLio.MyriadMediaEngineCore6

Public Class RemoteEditEngine

  Public Shared Property Current As RemoteEditEngine
  ''' <summary>The HTTP port forced with /ForceHttpModePort= (0 when not forced).</summary>
  Public Shared Property ForceHttpModePort As Integer

  Private ReadOnly _Dispatcher As Dispatcher
  Private ReadOnly _Settings As RESSettings
  Private ReadOnly _SilentMode As Boolean

  Public Sub New(dispatcher As Dispatcher, settings As RESSettings, silentMode As Boolean)
    _Dispatcher = dispatcher
    _Settings = settings
    _SilentMode = silentMode
    SharedLogging = New RemoteLogging(dispatcher)
  End Sub

  Public ReadOnly Property TaskManager As New TaskManager
  Public ReadOnly Property ActiveConnections As New ObservableCollection(Of RemoteConnection)
  Public ReadOnly Property SharedLogging As RemoteLogging
  Public Property InternalMyriadDatabase As MyriadDatabase
  Public Property AnywhereServiceVersion As Version

  Public ReadOnly Property WebControlPort As Integer
    Get
      Return If(ForceHttpModePort > 0, ForceHttpModePort, _Settings.WebControlPort)
    End Get
  End Property

  Public Async Function StartAsync() As Task
    SharedLogging.Add(AppLogItemStruct.SourceTypeEnum.System, "Remote Edit Server starting")
    Dim profileSettings As New SharedSettings
    profileSettings.LoadProfile(_Settings.ProfileName, True, SharedSettings.LoadProfileReportingLevelFlags.None)
    InternalMyriadDatabase = New MyriadDatabase(Nothing, profileSettings.FileLocations, Directory6.DirectoryDatabase.Current)
    If Await InternalMyriadDatabase.OpenDatabaseAsync(_Settings.SingleDatabaseName, profileSettings.FileLocations.SqlConnectionSettings.ConnectionString, New OpenDatabaseParams(True, _SilentMode)) Then
      SharedLogging.Add(AppLogItemStruct.SourceTypeEnum.System, $"Database {_Settings.SingleDatabaseName} opened")
    Else
      SharedLogging.Add(AppLogItemStruct.SourceTypeEnum.System, $"Database {_Settings.SingleDatabaseName} could not be opened")
    End If
    Try
      IO.Directory.CreateDirectory(_Settings.StagingDirectory)
    Catch ex As Exception
      SharedLogging.Add(AppLogItemStruct.SourceTypeEnum.System, $"The staging folder {_Settings.StagingDirectory} could not be created: {ex.Message}")
    End Try
    SharedLogging.Add(AppLogItemStruct.SourceTypeEnum.System, $"The web control service on port {WebControlPort} is not available: no users can connect")
  End Function

  Public Function ShutdownAsync() As Task
    TaskManager.Shutdown()
    For Each c In ActiveConnections.ToList()
      c.ServiceInstance?.Disconnect()
    Next
    InternalMyriadDatabase?.CloseDatabase()
    SharedLogging.Add(AppLogItemStruct.SourceTypeEnum.System, "Remote Edit Server stopped")
    Return Task.CompletedTask
  End Function

  Public Function RemoveConnectionAsync(connection As RemoteConnection) As Task
    Return _Dispatcher.InvokeAsync(Sub() ActiveConnections.Remove(connection)).Task
  End Function

End Class
