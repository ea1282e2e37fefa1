' Stand-in for GaldeLio.MyriadDatabaseCore6's task base (the GaldeLio library can't be had): a task is
' prepared, then started; it runs RunTaskAsync on the thread pool and ends Completed, Cancelled or
' Failed, and its manager removes it then when the matching auto-remove flag is set.
Imports System.ComponentModel
Imports System.Threading
Imports GaldeLio.Common6

Namespace MyriadTasks

  Public MustInherit Class MyriadTaskBase
    Implements INotifyPropertyChanged

    Public Enum TaskStatusEnum
      Created
      Prepared
      Starting
      Running
      Cancelling
      Completed
      Cancelled
      Failed
    End Enum

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private ReadOnly _Cancel As New CancellationTokenSource
    Private _Status As TaskStatusEnum = TaskStatusEnum.Created

    Public ReadOnly Property TaskGuid As Guid = Guid.NewGuid
    Public Property AutoRemoveOnCompletion As Boolean = True
    Public Property AutoRemoveOnCancelled As Boolean = True
    Public Property AutoRemoveOnFailed As Boolean = True
    Public Property TaskManager As TaskManager

    Public Property Status As TaskStatusEnum
      Get
        Return _Status
      End Get
      Protected Set(value As TaskStatusEnum)
        If _Status <> value Then
          _Status = value
          RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Status)))
        End If
      End Set
    End Property

    ''' <summary>Takes the task's parameters; the task is Prepared when they are accepted, else Failed.</summary>
    Public Async Function PrepareTaskAsync(params As Object, manager As TaskManager) As Task
      TaskManager = manager
      Status = If(Await OnPrepareAsync(params), TaskStatusEnum.Prepared, TaskStatusEnum.Failed)
      If Status = TaskStatusEnum.Failed Then TaskManager?.TaskEnded(Me)
    End Function

    Protected Overridable Function OnPrepareAsync(params As Object) As Task(Of Boolean)
      Return Task.FromResult(True)
    End Function

    Protected MustOverride Function RunTaskAsync(token As CancellationToken) As Task

    Public Sub StartTask()
      If Status <> TaskStatusEnum.Prepared Then Return
      Status = TaskStatusEnum.Starting
      Task.Run(AddressOf RunAsync)
    End Sub

    Private Async Function RunAsync() As Task
      Status = TaskStatusEnum.Running
      Try
        Await RunTaskAsync(_Cancel.Token)
        Status = If(_Cancel.IsCancellationRequested, TaskStatusEnum.Cancelled, TaskStatusEnum.Completed)
      Catch ex As OperationCanceledException
        Status = TaskStatusEnum.Cancelled
      Catch ex As Exception
        Append($"Task {TaskGuid} failed: {ex.Message}", DebugMode.Error, DebugIndent.None)
        Status = TaskStatusEnum.Failed
      End Try
      TaskManager?.TaskEnded(Me)
    End Function

    ''' <summary>A running task is asked to stop; one not yet started ends Cancelled at once.</summary>
    Public Function CancelTaskAsync() As Task
      Select Case Status
        Case TaskStatusEnum.Starting, TaskStatusEnum.Running
          Status = TaskStatusEnum.Cancelling
          _Cancel.Cancel()
        Case TaskStatusEnum.Created, TaskStatusEnum.Prepared
          _Cancel.Cancel()
          Status = TaskStatusEnum.Cancelled
          TaskManager?.TaskEnded(Me)
      End Select
      Return Task.CompletedTask
    End Function

    Public ReadOnly Property IsFinished As Boolean
      Get
        Return Status = TaskStatusEnum.Completed OrElse Status = TaskStatusEnum.Cancelled OrElse Status = TaskStatusEnum.Failed
      End Get
    End Property

  End Class

End Namespace
