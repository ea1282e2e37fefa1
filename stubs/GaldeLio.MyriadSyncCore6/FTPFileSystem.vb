Imports FluentFTP
' Stand-in for GaldeLio.MyriadSyncCore6's FTP destination, doing the work with FluentFTP.
' Settings.Host is "server[/folder]"; a recycle-delete moves the file into "Recycled" under the folder.
Public Class FTPFileSystem
  Inherits FileSystem

  Private _client As AsyncFtpClient

  Public Sub New()
    Name = "FTP"
  End Sub

  Public Sub New(settings As FTPFileSystemSettings)
    Me.New()
    Me.Settings = settings
  End Sub

  Public Overrides ReadOnly Property FileSystemType As FileSystemTypeEnum = FileSystemTypeEnum.FTP
  Public Overrides ReadOnly Property KeepConnected As Boolean = False

  Private ReadOnly Property FtpSettings As FTPFileSystemSettings
    Get
      Return DirectCast(Settings, FTPFileSystemSettings)
    End Get
  End Property

  Private Function RemotePath(folder As String, name As String) As String
    Dim host = If(FtpSettings.Host, "")
    Dim slash = host.IndexOf("/"c)
    Dim basePath = If(slash >= 0, host.Substring(slash), "")
    Return "/" & JoinPath(basePath, JoinPath(folder, name))
  End Function

  Public Overrides Function OpenAsync(settings As FileSystemSettings, backupSettings As PlayoutBackupSettings) As Task
    settings.IsAuthenticated = True
    Return MyBase.OpenAsync(settings, backupSettings)
  End Function

  Public Overrides Async Function ConnectAsync() As Task
    If _client IsNot Nothing AndAlso _client.IsConnected Then Return
    Dim host = If(FtpSettings.Host, "").Split("/"c)(0)
    _client = New AsyncFtpClient(host, If(FtpSettings.UserName, "anonymous"), If(FtpSettings.Password, ""), If(FtpSettings.Port > 0, FtpSettings.Port, 21))
    If FtpSettings.FtpProtocol = FTPFileSystemSettings.FtpProtocolEnum.FTPS Then _client.Config.EncryptionMode = FtpEncryptionMode.Explicit
    Await _client.Connect()
  End Function

  Public Overrides Async Function DisconnectAsync() As Task
    If _client IsNot Nothing Then
      Await _client.Disconnect()
      _client.Dispose()
      _client = Nothing
    End If
  End Function

  Public Overrides Async Function CloseAsync() As Task
    Await DisconnectAsync()
    Await MyBase.CloseAsync()
  End Function

  Public Overrides Async Function VerifyAccessAsync() As Task
    Await ConnectAsync()
    Await _client.GetListing(RemotePath(Nothing, Nothing))
  End Function

  Private Shared Function ToItem(item As FtpListItem, folder As String) As FileSystemItem
    Return New FileSystemItem(item.Name) With {.Path = folder, .IsFile = item.Type = FtpObjectType.File, .LastWriteTimeUtc = item.Modified}
  End Function

  Protected Overrides Async Function RunCoreAsync(op As FileSystemOperation) As Task
    Await ConnectAsync()
    Dim token = If(op.CancelTokenSource Is Nothing, Threading.CancellationToken.None, op.CancelTokenSource.Token)
    Select Case op.OperationType
      Case FileSystemOperation.OperationTypeEnum.GetItems
        If String.IsNullOrEmpty(op.Source.Name) Then
          If Await _client.DirectoryExists(RemotePath(op.Source.Path, Nothing), token) Then
            For Each item In Await _client.GetListing(RemotePath(op.Source.Path, Nothing), token)
              op.ResultItems.Add(ToItem(item, op.Source.Path))
            Next
          End If
        Else
          Dim info = Await _client.GetObjectInfo(RemotePath(op.Source.Path, op.Source.Name), True, token)
          If info IsNot Nothing Then op.ResultItems.Add(ToItem(info, op.Source.Path))
        End If

      Case FileSystemOperation.OperationTypeEnum.Upload
        Dim target = RemotePath(op.Destination.Path, op.Destination.Name)
        Dim source = op.Source.EntityStream
        Dim writeTime = op.Source.LastWriteTimeUtc
        If source Is Nothing Then
          Dim sourceFile = IO.Path.Combine(op.Source.Path, op.Source.Name)
          source = IO.File.OpenRead(sourceFile)
          If writeTime = Date.MinValue Then writeTime = IO.File.GetLastWriteTimeUtc(sourceFile)
        End If
        Try
          Await _client.UploadStream(source, target, FtpRemoteExists.Overwrite, True, Nothing, token)
        Finally
          If op.Source.EntityStream Is Nothing Then source.Dispose()
        End Try
        If writeTime <> Date.MinValue Then Await _client.SetModifiedTime(target, writeTime, token)
        op.ResultItems.Add(New FileSystemItem(op.Destination.Name) With {.Path = op.Destination.Path, .IsFile = True, .LastWriteTimeUtc = writeTime})
        op.DidSomething = True

      Case FileSystemOperation.OperationTypeEnum.Download
        Dim target = IO.Path.Combine(op.Destination.Path, op.Destination.Name)
        Await _client.DownloadFile(target, RemotePath(op.Source.Path, op.Source.Name), FtpLocalExists.Overwrite, FtpVerify.None, Nothing, token)
        op.ResultItems.Add(New FileSystemItem(op.Destination.Name) With {.Path = op.Destination.Path, .IsFile = True})
        op.DidSomething = True

      Case FileSystemOperation.OperationTypeEnum.Delete
        Dim p = RemotePath(op.Source.Path, op.Source.Name)
        If Await _client.FileExists(p, token) Then
          If op.RecycleOnDelete Then
            Dim recycled = RemotePath(DiskFileSystem.RECYCLE_FOLDER & "\" & op.Source.Path, op.Source.Name)
            Await _client.CreateDirectory(recycled.Substring(0, recycled.LastIndexOf("/"c)), True, token)
            Await _client.MoveFile(p, recycled, FtpRemoteExists.Overwrite, token)
          Else
            Await _client.DeleteFile(p, token)
          End If
          op.DidSomething = True
        End If

      Case FileSystemOperation.OperationTypeEnum.CreateFolderAsync
        Await _client.CreateDirectory(RemotePath(op.Source.Path, op.Destination.Name), True, token)
        op.DidSomething = True

      Case FileSystemOperation.OperationTypeEnum.RenameAsync
        Dim target = RemotePath(op.Source.Path, op.Destination.Name)
        Await _client.MoveFile(RemotePath(op.Source.Path, op.Source.Name), target, FtpRemoteExists.Overwrite, token)
        op.ResultItems.Add(New FileSystemItem(op.Destination.Name) With {.Path = op.Source.Path, .IsFile = True})
        op.DidSomething = True
    End Select
  End Function
End Class
