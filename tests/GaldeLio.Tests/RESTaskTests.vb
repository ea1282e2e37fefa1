Imports GaldeLio.MyriadDatabaseCore6.MyriadTasks
Imports GaldeLio.MyriadRemote6.Server
Imports Xunit

''' <summary>
''' Runs ExampleMyriadTask through a TaskManager with auto-removal off, logging every Status change
''' to _Statuses. The tests check that the status sequence runs in order and that completed or
''' cancelled tasks stay listed until removed explicitly. A handler starts each task on Prepared, so
''' calling PrepareTaskAsync is enough to make it run.
''' </summary>
Public Class RESTaskTests

  ' As MainWindow.AddTask does it: auto-remove off, start on Prepared, added before preparing.
  Private ReadOnly _Statuses As New System.Collections.Concurrent.ConcurrentQueue(Of MyriadTaskBase.TaskStatusEnum)

  Private Async Function AddDemoTaskAsync(manager As TaskManager, delay As TimeSpan) As Task(Of ExampleMyriadTask)
    Dim t As New ExampleMyriadTask With {.AutoRemoveOnCancelled = False, .AutoRemoveOnCompletion = False, .AutoRemoveOnFailed = False}
    AddHandler t.PropertyChanged, Sub(sender, e)
                                    If e.PropertyName <> "Status" Then Return
                                    _Statuses.Enqueue(t.Status)
                                    If t.Status = MyriadTaskBase.TaskStatusEnum.Prepared Then t.StartTask()
                                  End Sub
    ' The task is registered with the manager before it is prepared, and the add must report
    ' success.
    Assert.True((Await manager.AddNewTaskAsync(t)).Result)
    Await t.PrepareTaskAsync(New ExampleMyriadTask.ExampleTasksParams With {.DelayUntilUtc = Date.UtcNow + delay}, manager)
    Return t
  End Function

  ''' <summary>
  ''' Polls every 20 ms for up to 10 seconds and returns quietly on timeout, leaving the following
  ''' asserts to fail.
  ''' </summary>
  Private Shared Async Function WaitForEndAsync(t As MyriadTaskBase) As Task
    Dim until = Date.UtcNow.AddSeconds(10)
    While Not t.IsFinished AndAlso Date.UtcNow < until
      Await Task.Delay(20)
    End While
  End Function

  <Fact>
  Public Async Function DemoTaskStartsItselfCompletesAndStaysListed() As Task
    Dim manager As New TaskManager
    Dim t = Await AddDemoTaskAsync(manager, TimeSpan.FromMilliseconds(300))
    ' With a 300 ms delay the task cannot have completed yet when preparation returns.
    Assert.NotEqual(MyriadTaskBase.TaskStatusEnum.Completed, t.Status)
    Await WaitForEndAsync(t)
    ' Exactly these four statuses, in this order, must have been recorded, with no duplicates or
    ' extra states.
    Assert.Equal({MyriadTaskBase.TaskStatusEnum.Prepared, MyriadTaskBase.TaskStatusEnum.Starting, MyriadTaskBase.TaskStatusEnum.Running, MyriadTaskBase.TaskStatusEnum.Completed}, _Statuses.ToArray())
    Assert.Contains(t, manager.Tasks)
    Assert.True(Await manager.RemoveTaskAsync(t.TaskGuid))
    Assert.Empty(manager.Tasks)
  End Function

  <Fact>
  Public Async Function CancelledDemoTaskEndsCancelled() As Task
    Dim manager As New TaskManager
    Dim t = Await AddDemoTaskAsync(manager, TimeSpan.FromSeconds(30))
    ' With a 30 second delay the task is still running after 100 ms, so the manager must count it
    ' as running.
    Await Task.Delay(100)
    Assert.Equal(1, manager.GetRunningTasksCount())
    Await t.CancelTaskAsync()
    Await WaitForEndAsync(t)
    Assert.Equal(MyriadTaskBase.TaskStatusEnum.Cancelled, t.Status)
    Assert.Contains(t, manager.Tasks)
  End Function

End Class
