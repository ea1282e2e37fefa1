Imports System.Runtime.CompilerServices
Imports System.Windows.Threading
' Stand-in for GaldeLio.Common6.UI's task helper: waits for a task from synchronous code. On a
' WPF dispatcher thread it keeps the dispatcher running meanwhile, so the task can finish there.
Partial Public Module TaskAwait

  <Extension>
  Public Sub Await(task As Task)
    If Threading.SynchronizationContext.Current IsNot Nothing Then PumpUntilDone(task)
    task.GetAwaiter().GetResult()
  End Sub

  Private Sub PumpUntilDone(task As Task)
    If Dispatcher.FromThread(Threading.Thread.CurrentThread) Is Nothing Then Return
    Dim frame As New DispatcherFrame
    task.ContinueWith(Sub(t) frame.Continue = False, TaskScheduler.Default)
    Dispatcher.PushFrame(frame)
  End Sub

End Module
