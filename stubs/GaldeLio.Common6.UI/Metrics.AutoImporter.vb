' Stand-in for GaldeLio's application metrics (App Insights and Raygun telemetry services): events go to
' the debug log only.
Imports System.Windows
Imports GaldeLio.Common6
Partial Public Class Metrics

  Public Class InitMetricsParams
    Public Sub New(appInsightsConnectionString As String, raygunApiKey As String, trackExceptions As Boolean)
    End Sub
  End Class

  Private _Name As String

  Public Sub New(application As Application, trackWindows As Boolean)
  End Sub

  Public Sub InitializeApplication(params As InitMetricsParams, name As String)
    _Name = name
    Append($"Metrics: {name} started", DebugMode.Detailed, DebugIndent.None)
  End Sub

  Public Shared Sub SetRaygunUserId(userId As String)
  End Sub

  Public Sub TrackEvent(name As String, Optional properties As Dictionary(Of String, String) = Nothing, Optional metrics As Dictionary(Of String, Double) = Nothing)
    Append($"Metrics: {_Name} {name} {String.Join(",", If(properties, New Dictionary(Of String, String)))} {String.Join(",", If(metrics, New Dictionary(Of String, Double)))}", DebugMode.Verbose, DebugIndent.None)
  End Sub

  Public Sub ApplicationStartupFinished()
    TrackEvent("ApplicationStartupFinished")
  End Sub

End Class
