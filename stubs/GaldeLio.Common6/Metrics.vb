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

  Private _AppName As String
  Private _Enabled As Boolean

  Public Sub New(application As Object, enabled As Boolean)
    _AppName = application?.GetType().Assembly.GetName().Name
    _Enabled = enabled
  End Sub

  Public Sub InitializeApplication(params As InitMetricsParams, Optional name As String = Nothing)
    _Enabled = params.Enabled
    If name IsNot Nothing Then _AppName = name
    TrackEvent("ApplicationStarting")
  End Sub

  Public Shared Sub InitializeLiveMetrics(params As InitLiveMetricsParams)
  End Sub

  Public Shared Sub SetRaygunUserId(userId As String)
    Append($"Metrics user {userId}", DebugMode.Verbose, DebugIndent.None)
  End Sub

  Public Sub TrackEvent(name As String, Optional properties As Dictionary(Of String, String) = Nothing, Optional metrics As Dictionary(Of String, Double) = Nothing)
    If _Enabled Then LogEvent(_AppName, name, properties, metrics)
  End Sub

  Public Sub ApplicationStartupFinished()
    TrackEvent("ApplicationStartupFinished")
  End Sub

  Private Shared Sub LogEvent(source As String, name As String, properties As Dictionary(Of String, String), metrics As Dictionary(Of String, Double))
    Append($"Metrics event {source}: {name} {String.Join(",", If(properties, New Dictionary(Of String, String)))} {String.Join(",", If(metrics, New Dictionary(Of String, Double)))}", DebugMode.Verbose, DebugIndent.None)
  End Sub

  ''' <summary>Records an object's events; the owner is kept as Object so this library stays free of WPF.</summary>
  Partial Public Class ObjectWatcher

    Private ReadOnly _Name As String

    Public Sub New(owner As Object, trackLoaded As Boolean, trackUnloaded As Boolean)
      _Name = owner?.GetType().Name
    End Sub

    Public Sub TrackEvent(name As String, Optional properties As Dictionary(Of String, String) = Nothing, Optional metrics As Dictionary(Of String, Double) = Nothing)
      LogEvent(_Name, name, properties, metrics)
    End Sub

  End Class

  Partial Public Class WindowWatcher
    Inherits ObjectWatcher

    Public Sub New(window As Object)
      MyBase.New(window, True, True)
    End Sub

    Public Sub UserClickedOk()
      TrackEvent("UserClickedOk")
    End Sub

  End Class

  Partial Public Class ViewWatcher
    Inherits ObjectWatcher

    Public Sub New(owner As Object)
      MyBase.New(owner, True, True)
    End Sub

  End Class

  ''' <summary>Turns {"key1","value1","key2","value2",...} into a dictionary.</summary>
  Public Shared Function GetPropertiesFromPairsArray(pairs As String()) As Dictionary(Of String, String)
    Dim result As New Dictionary(Of String, String)
    For i = 0 To pairs.Length - 2 Step 2
      result(pairs(i)) = pairs(i + 1)
    Next
    Return result
  End Function

End Class
