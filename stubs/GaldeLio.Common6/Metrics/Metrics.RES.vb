' Stand-in for GaldeLio.Common6's Metrics (Application Insights / Raygun telemetry): records events to the debug log.
Partial Public Class Metrics

  Public Class InitMetricsParams
    Public Sub New(connectionString As String, raygunApiKey As String, enabled As Boolean)
      Me.ConnectionString = connectionString
      Me.Enabled = enabled
    End Sub
    Public Property ConnectionString As String
    Public Property Enabled As Boolean
  End Class

  Public Class InitLiveMetricsParams
    Public Sub New(connectionString As String, apiKey As String)
    End Sub
  End Class

  Private ReadOnly _AppName As String
  Private _Enabled As Boolean

  Public Sub New(application As Object, enabled As Boolean)
    _AppName = application?.GetType().Assembly.GetName().Name
    _Enabled = enabled
  End Sub

  Public Sub InitializeApplication(params As InitMetricsParams)
    _Enabled = params.Enabled
    TrackEvent("ApplicationStarting")
  End Sub

  Public Shared Sub InitializeLiveMetrics(params As InitLiveMetricsParams)
  End Sub

  Public Shared Sub SetRaygunUserId(userId As String)
    Append($"Metrics user {userId}", DebugMode.Verbose, DebugIndent.None)
  End Sub

  Public Sub TrackEvent(name As String)
    If _Enabled Then Append($"Metrics event {_AppName}: {name}", DebugMode.Verbose, DebugIndent.None)
  End Sub

  Public Sub ApplicationStartupFinished()
    TrackEvent("ApplicationStartupFinished")
  End Sub

  ''' <summary>Records a window's events; the owner is any window (kept as Object so this library stays free of WPF).</summary>
  Partial Public Class WindowWatcher
    Private ReadOnly _Name As String
    Public Sub New(owner As Object)
      _Name = owner?.GetType().Name
    End Sub
    Public Sub TrackEvent(name As String)
      Append($"Metrics event {_Name}: {name}", DebugMode.Verbose, DebugIndent.None)
    End Sub
    Public Sub UserClickedOk()
      TrackEvent("UserClickedOk")
    End Sub
  End Class

End Class
