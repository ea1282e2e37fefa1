Imports System.IO
' Stand-in for GaldeLio.MyriadSyncCore6's disk destination: real copies, listings and deletes
' under the folder in DiskFileSystemSettings.Path. A recycle-delete moves the file into the
' "Recycled" folder at the top of the destination.
Public Class DiskFileSystem
  Inherits FileSystem

  Public Const RECYCLE_FOLDER As String = "Recycled"

  Public Sub New()
    Name = "Disk"
  End Sub

  Public Overrides ReadOnly Property FileSystemType As FileSystemTypeEnum = FileSystemTypeEnum.DiskDrive

  Public Function GetSettings() As DiskFileSystemSettings
    Return DirectCast(Settings, DiskFileSystemSettings)
  End Function

  Private ReadOnly Property Root As String
    Get
      Return DirectCast(Settings, DiskFileSystemSettings).Path
    End Get
  End Property

  Private Function FullPath(folder As String, name As String) As String
    Return Path.Combine(Root, JoinPath(folder, name).Replace("/"c, Path.DirectorySeparatorChar))
  End Function

  Public Overrides Function OpenAsync(settings As FileSystemSettings, backupSettings As PlayoutBackupSettings) As Task
    settings.IsAuthenticated = True
    Return MyBase.OpenAsync(settings, backupSettings)
  End Function

  Public Overrides Function VerifyAccessAsync() As Task
    If String.IsNullOrWhiteSpace(Root) OrElse Not Directory.Exists(Root) Then
      Throw New DirectoryNotFoundException($"The backup folder '{Root}' can't be reached.")
    End If
    Dim probe = Path.Combine(Root, $".access_{Guid.NewGuid():N}")
    File.WriteAllText(probe, "")
    File.Delete(probe)
    Return Task.CompletedTask
  End Function

  Private Shared Function ToItem(info As FileSystemInfo, folder As String) As FileSystemItem
    Return New FileSystemItem(info.Name) With {.Path = folder, .IsFile = TypeOf info Is FileInfo, .LastWriteTimeUtc = info.LastWriteTimeUtc}
  End Function

  Protected Overrides Async Function RunCoreAsync(op As FileSystemOperation) As Task
    Dim token = If(op.CancelTokenSource Is Nothing, Threading.CancellationToken.None, op.CancelTokenSource.Token)
    Select Case op.OperationType
      Case FileSystemOperation.OperationTypeEnum.GetItems
        Dim folder = FullPath(op.Source.Path, Nothing)
        If String.IsNullOrEmpty(op.Source.Name) Then
          If Directory.Exists(folder) Then
            For Each info In New DirectoryInfo(folder).GetFileSystemInfos()
              op.ResultItems.Add(ToItem(info, op.Source.Path))
            Next
          End If
        Else
          Dim p = FullPath(op.Source.Path, op.Source.Name)
          If File.Exists(p) Then op.ResultItems.Add(ToItem(New FileInfo(p), op.Source.Path))
          If Directory.Exists(p) Then op.ResultItems.Add(ToItem(New DirectoryInfo(p), op.Source.Path))
        End If

      Case FileSystemOperation.OperationTypeEnum.Upload
        Dim target = FullPath(op.Destination.Path, op.Destination.Name)
        Directory.CreateDirectory(Path.GetDirectoryName(target))
        Dim source = op.Source.EntityStream
        Dim writeTime = op.Source.LastWriteTimeUtc
        If source Is Nothing Then
          Dim sourceFile = Path.Combine(op.Source.Path, op.Source.Name)
          source = File.OpenRead(sourceFile)
          If writeTime = Date.MinValue Then writeTime = File.GetLastWriteTimeUtc(sourceFile)
        End If
        ' The copy goes to a .partial file first, so the target only appears once it is complete.
        Dim partialFile = target & ".partial"
        Try
          Using output = File.Create(partialFile)
            Await source.CopyToAsync(output, 81920, token)
          End Using
          If File.Exists(target) Then File.Delete(target)
          File.Move(partialFile, target)
        Catch ex As OperationCanceledException
          File.Delete(partialFile)
          Throw
        Finally
          If op.Source.EntityStream Is Nothing Then source.Dispose()
        End Try
        If writeTime <> Date.MinValue Then File.SetLastWriteTimeUtc(target, writeTime)
        op.ResultItems.Add(ToItem(New FileInfo(target), op.Destination.Path))
        op.DidSomething = True

      Case FileSystemOperation.OperationTypeEnum.Download
        Dim target = Path.Combine(op.Destination.Path, op.Destination.Name)
        Directory.CreateDirectory(op.Destination.Path)
        File.Copy(FullPath(op.Source.Path, op.Source.Name), target, True)
        op.ResultItems.Add(ToItem(New FileInfo(target), op.Destination.Path))
        op.DidSomething = True

      Case FileSystemOperation.OperationTypeEnum.Delete
        Dim p = FullPath(op.Source.Path, op.Source.Name)
        If File.Exists(p) Then
          If op.RecycleOnDelete Then
            Dim recycled = FullPath(RECYCLE_FOLDER & "\" & op.Source.Path, op.Source.Name)
            Directory.CreateDirectory(Path.GetDirectoryName(recycled))
            If File.Exists(recycled) Then File.Delete(recycled)
            File.Move(p, recycled)
          Else
            File.Delete(p)
          End If
          op.DidSomething = True
        End If

      Case FileSystemOperation.OperationTypeEnum.CreateFolderAsync
        Directory.CreateDirectory(FullPath(op.Source.Path, op.Destination.Name))
        op.DidSomething = True

      Case FileSystemOperation.OperationTypeEnum.RenameAsync
        Dim p = FullPath(op.Source.Path, op.Source.Name)
        Dim target = FullPath(op.Source.Path, op.Destination.Name)
        If File.Exists(target) Then File.Delete(target)
        File.Move(p, target)
        op.ResultItems.Add(ToItem(New FileInfo(target), op.Source.Path))
        op.DidSomething = True
    End Select
  End Function
End Class
