' Stand-in for GaldeLio.MyriadSyncCore6: told by a file system as an operation runs.
Public Interface IFileSystemOperationCallback
  Sub FileSystemOperationStarted(operation As FileSystemOperation, fileSystem As FileSystem)
  Sub FileSystemOperationCompleted(operation As FileSystemOperation, fileSystem As FileSystem)
  Sub StatusMessage(message As String, operation As FileSystemOperation, fileSystem As FileSystem)
End Interface
