' Stand-in for GaldeLio.MyriadDatabaseCore6's task manager (the GaldeLio library can't be had): holds
' the tasks in a list the UI can bind to; list changes go through the creator's synchronisation context.
Imports GaldeLio.Common6
Imports System.Collections.ObjectModel
Imports System.Threading
Imports GaldeLio.MyriadCore6.Connections.Responses

Namespace MyriadTasks

  Public Class TaskManager

    Private ReadOnly _Context As SynchronizationContext = SynchronizationContext.Current
    Private _IsShutdown As Boolean

    Public ReadOnly Property Tasks As New ObservableCollection(Of MyriadTaskBase)

    Private Sub OnContext(action As Action)
      If _Context Is Nothing OrElse _Context Is SynchronizationContext.Current Then action() Else _Context.Send(Sub(s) action(), Nothing)
    End Sub

    ''' <summary>Adds the task; refused (Result False) once the manager is shut down or for a task already held.</summary>
    Public Function AddNewTaskAsync(newTask As MyriadTaskBase) As Task(Of ObjectResult(Of Boolean))
      Dim added As Boolean = False
      OnContext(Sub()
                  If Not _IsShutdown AndAlso newTask IsNot Nothing AndAlso Not Tasks.Contains(newTask) Then
                    newTask.TaskManager = Me
                    Tasks.Add(newTask)
                    added = True
                  End If
                End Sub)
      Return Task.FromResult(New ObjectResult(Of Boolean) With {.Result = added})
    End Function

    Public Function RemoveTaskAsync(taskGuid As Guid) As Task(Of Boolean)
      Dim removed As Boolean = False
      OnContext(Sub()
                  Dim t = Tasks.FirstOrDefault(Function(x) x.TaskGuid = taskGuid)
                  If t IsNot Nothing Then removed = Tasks.Remove(t)
                End Sub)
      Return Task.FromResult(removed)
    End Function

    Public Function GetRunningTasksCount() As Integer
      Return Tasks.Where(Function(t) t.Status = MyriadTaskBase.TaskStatusEnum.Starting OrElse t.Status = MyriadTaskBase.TaskStatusEnum.Running OrElse t.Status = MyriadTaskBase.TaskStatusEnum.Cancelling).Count
    End Function

    ''' <summary>Called by a task when it ends: removes it when its auto-remove flag for that end is set.</summary>
    Friend Sub TaskEnded(t As MyriadTaskBase)
      Dim remove As Boolean
      Select Case t.Status
        Case MyriadTaskBase.TaskStatusEnum.Completed : remove = t.AutoRemoveOnCompletion
        Case MyriadTaskBase.TaskStatusEnum.Cancelled : remove = t.AutoRemoveOnCancelled
        Case MyriadTaskBase.TaskStatusEnum.Failed : remove = t.AutoRemoveOnFailed
      End Select
      If remove Then RemoveTaskAsync(t.TaskGuid)
    End Sub

    ''' <summary>Cancels every unfinished task and refuses new ones.</summary>
    Public Sub Shutdown()
      _IsShutdown = True
      For Each t In Tasks.ToList()
        If Not t.IsFinished Then t.CancelTaskAsync()
      Next
    End Sub

  End Class

End Namespace
