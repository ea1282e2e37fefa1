Imports System.Threading
Imports GaldeLio.MyriadDatabaseCore6.MyriadTasks

''' <summary>
''' Demo task: once prepared with a start time, it waits until that time and then completes.
''' </summary>
Public Class ExampleMyriadTask
  Inherits MyriadTaskBase

  Public Class ExampleTasksParams
    Public Property DelayUntilUtc As Date
  End Class

  Private _DelayUntilUtc As Date

  Protected Overrides Function OnPrepareAsync(params As Object) As Task(Of Boolean)
    Dim p = TryCast(params, ExampleTasksParams)
    If p Is Nothing Then Return Task.FromResult(False)
    _DelayUntilUtc = p.DelayUntilUtc
    Return Task.FromResult(True)
  End Function

  Protected Overrides Async Function RunTaskAsync(token As CancellationToken) As Task
    Dim wait = _DelayUntilUtc - Date.UtcNow
    If wait > TimeSpan.Zero Then Await Task.Delay(wait, token)
  End Function

End Class
