' Stand-in for GaldeLio.Common6.UI's DispatchService: runs an action on the UI thread.
Imports System.Windows
Imports GaldeLio.Common6
Partial Public Class DispatchService

  Public Shared Sub Invoke(action As Action)
    Dim dispatcher = Application.Current?.Dispatcher
    If dispatcher Is Nothing OrElse dispatcher.CheckAccess() Then
      action()
    Else
      dispatcher.Invoke(action)
    End If
  End Sub

End Class
