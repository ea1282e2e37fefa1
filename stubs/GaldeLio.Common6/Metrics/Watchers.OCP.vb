' Stand-in for GaldeLio.Common6's metrics watchers (telemetry service): events go to the debug log.
Namespace Metrics

  Partial Public Class ViewWatcher
    Inherits ObjectWatcher

    Public Sub New(owner As Object)
      MyBase.New(owner, True, True)
    End Sub

  End Class

  Partial Public Class WindowWatcher
    Inherits ObjectWatcher

    Public Sub New(owner As Object)
      MyBase.New(owner, True, True)
    End Sub

    Public Overloads Sub TrackEvent(name As String)
      TrackEvent(name, Nothing, Nothing)
    End Sub

  End Class

End Namespace
