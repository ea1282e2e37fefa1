Imports System.ComponentModel
Imports GaldeLio.MyriadMediaEngineCore6
Imports Newtonsoft.Json
' Stand-in for GaldeLio.MyriadSyncCore6: a backup destination. RunOperationAsync runs one
' operation through the destination's own RunCoreAsync and tells the operation's callback.
Public MustInherit Class FileSystem
  Implements INotifyPropertyChanged
  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  Public Enum FileSystemTypeEnum
    <Description("Local or network disk")> DiskDrive
    <Description("Dropbox")> Dropbox
    <Description("OneDrive")> OneDrive
    <Description("FTP")> FTP
  End Enum

  Protected Sub NotifyPropertyChanged(name As String)
    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
  End Sub

  Public Property Name As String
  Public Property Settings As FileSystemSettings
  Public MustOverride ReadOnly Property FileSystemType As FileSystemTypeEnum
  <JsonIgnore> Public Property IsOpen As Boolean
  <JsonIgnore> Public Property IsSigningIn As Boolean
  <JsonIgnore> Public Property HasValidAuthentication As Boolean
  <JsonIgnore> Public Property LogAuthError As Boolean = True
  <JsonIgnore> Public Property CurrentOperation As FileSystemOperation
  <JsonIgnore> Public Property AppLog As AppLog
  Private _LastOperationDescription As String
  <JsonIgnore> Public Property LastOperationDescription As String
    Get
      Return _LastOperationDescription
    End Get
    Set(value As String)
      _LastOperationDescription = value
      NotifyPropertyChanged(NameOf(LastOperationDescription))
    End Set
  End Property
  ''' <summary>False where each pass connects and disconnects again.</summary>
  <JsonIgnore> Public Overridable ReadOnly Property KeepConnected As Boolean = True
  <JsonIgnore> Public Overridable ReadOnly Property MustPrecreateDirectories As Boolean = True

  Public Overridable Function OpenAsync(settings As FileSystemSettings, backupSettings As PlayoutBackupSettings) As Task
    Me.Settings = settings
    IsOpen = True
    Return Task.CompletedTask
  End Function

  Public Overridable Function CloseAsync() As Task
    IsOpen = False
    HasValidAuthentication = False
    Return Task.CompletedTask
  End Function

  Public Function ShutdownAsync() As Task
    Return CloseAsync()
  End Function

  Public Overridable Function ConnectAsync() As Task
    Return VerifyAccessAsync()
  End Function

  Public Overridable Function DisconnectAsync() As Task
    Return Task.CompletedTask
  End Function

  ''' <summary>Throws when the destination can't be reached or written.</summary>
  Public MustOverride Function VerifyAccessAsync() As Task

  Public Overridable Function AuthenticateAsync() As Task
    Return VerifyAccessAsync()
  End Function

  ''' <summary>Destinations that need a sign-in can't get one here.</summary>
  Public Overridable Function AskForAuthentication(callback As Object) As Task(Of Boolean)
    Return Task.FromResult(Settings.IsAuthenticated)
  End Function

  Protected MustOverride Function RunCoreAsync(operation As FileSystemOperation) As Task

  Public Async Function RunOperationAsync(operation As FileSystemOperation) As Task(Of FileSystemOperation)
    operation.AttemptCount += 1
    If operation.SetAsCurrentOperation Then CurrentOperation = operation
    operation.Callback?.FileSystemOperationStarted(operation, Me)
    Try
      operation.CancelTokenSource?.Token.ThrowIfCancellationRequested()
      Await RunCoreAsync(operation)
      operation.Result = FileSystemOperation.ResultEnum.Success
    Catch ex As OperationCanceledException
      operation.Result = FileSystemOperation.ResultEnum.Aborted
    Catch ex As Exception
      operation.Result = FileSystemOperation.ResultEnum.Failed
      operation.ErrorInfo.Exception = ex
      operation.ErrorInfo.IsAuth = TypeOf ex Is UnauthorizedAccessException
    End Try
    If CurrentOperation Is operation Then CurrentOperation = Nothing
    operation.Callback?.FileSystemOperationCompleted(operation, Me)
    Return operation
  End Function

  ''' <summary>Joins a "\"-separated folder and a name into a relative path with "/".</summary>
  Protected Shared Function JoinPath(folder As String, name As String) As String
    Dim parts = New List(Of String)
    If Not String.IsNullOrEmpty(folder) Then parts.AddRange(folder.Split("\"c, "/"c).Where(Function(p) p <> ""))
    If Not String.IsNullOrEmpty(name) Then parts.Add(name)
    Return String.Join("/", parts)
  End Function
End Class
