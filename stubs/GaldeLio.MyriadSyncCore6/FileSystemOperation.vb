Imports System.Threading
' Stand-in for GaldeLio.MyriadSyncCore6: one operation a file system runs, and its result.
Public Class FileSystemOperation
  Public Const OptionNameCopyJumpList As String = "CopyJumpList"

  Public Enum OperationTypeEnum
    ''' <summary>Lists the items in Source.Path; with a Source.Name, only that item.</summary>
    GetItems
    Upload
    Download
    Delete
    CreateFolderAsync
    RenameAsync
  End Enum

  Public Enum ResultEnum
    None
    Success
    Failed
    Aborted
  End Enum

  Public Class OperationErrorInfo
    Public Property Exception As Exception
    Public Property IsAuth As Boolean
  End Class

  Public Property OperationType As OperationTypeEnum
  Public Property Source As FileSystemItem
  Public Property Destination As FileSystemItem
  Public Property CancelTokenSource As CancellationTokenSource
  Public Property DisposeCancelTokenSource As Boolean
  Public Property Progress As Common6.ProgressClass
  Public Property SetAsCurrentOperation As Boolean
  Public Property Callback As IFileSystemOperationCallback
  Public Property Tag As Object
  Public Property RecycleOnDelete As Boolean
  Public Property AdditionalSettings As KeyValuePair(Of String, Object)
  Public Property Result As ResultEnum
  Public Property ResultItems As New List(Of FileSystemItem)
  Public Property ErrorInfo As New OperationErrorInfo
  Public Property DidSomething As Boolean
  Public Property AttemptCount As Integer
End Class
