' Stand-in for GaldeLio.Common6's DispatchService: runs an action on the application's UI thread.
Namespace Global.GaldeLio.Common6
  Partial Public Class DispatchService
    Public Shared Sub Invoke(action As Action)
      Dim dispatcher = Application.Current?.Dispatcher
      If dispatcher Is Nothing OrElse dispatcher.CheckAccess() Then action() Else dispatcher.Invoke(action)
    End Sub
  End Class
End Namespace
