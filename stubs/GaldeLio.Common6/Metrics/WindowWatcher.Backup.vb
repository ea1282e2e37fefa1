' Stand-in for GaldeLio.Common6's window metrics (telemetry service): records the window to the debug log.
Namespace Metrics
  Partial Public Class WindowWatcher
    Public Sub New(window As Object)
      Append($"Metrics window {window?.GetType().Name}", DebugMode.Verbose, DebugIndent.None)
    End Sub
  End Class
End Namespace
