' Stand-in for GaldeLio.Common6's window metrics (telemetry service): events go to the debug log only.
Namespace Metrics

  Partial Public Class WindowWatcher
    Inherits ObjectWatcher

    Public Sub New(window As Object)
      MyBase.New(window, True, True)
    End Sub

    Public Overloads Sub TrackEvent(name As String)
      TrackEvent(name, Nothing, Nothing)
    End Sub

  End Class

End Namespace
