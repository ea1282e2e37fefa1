' Shared Prism commands open a URL through the shell, and the help command first records the click
' as a metrics event. Only the private shared instance, built with the flag set, creates a metrics
' watcher, and the help command reaches that watcher through it. Blank URLs are ignored, and any
' error from tracking or from starting the process is caught and dropped.
Imports GaldeLio.Common6.Metrics
Imports Prism.Commands

Public Class Helpers

  Private Shared ReadOnly SharedInstance As New Helpers(True)
  Friend SharedMetrics As ObjectWatcher
  Public Sub New()

  End Sub

  Public Sub New(isSharedInstance As Boolean)
    If isSharedInstance Then
      SharedMetrics = New ObjectWatcher(Me, False, False)
    End If
  End Sub

  'Support open clickable hyperlinks on external pages
  Public Shared Property OpenUrlCommand As New DelegateCommand(Of String)(AddressOf ExecuteOpenUrl)

  Public Shared Sub ExecuteOpenUrl(url As String)
    If Not String.IsNullOrWhiteSpace(url) Then
      Try
        Process.Start(url)
      Catch ex As Exception
        'Clear down
      End Try
    End If
  End Sub

  Public Shared Property OpenHelpUrlCommand As New DelegateCommand(Of String)(AddressOf ExecuteOpenHelpUrl)

  Public Shared Sub ExecuteOpenHelpUrl(HelpUrl As String)
    If Not String.IsNullOrWhiteSpace(HelpUrl) Then
      Try
        ' Tracking has its own Try, so a metrics failure still lets the URL open below.
        SharedInstance.SharedMetrics.TrackEvent("OpenHelpUrl", GetPropertiesFromPairsArray({"url", HelpUrl}), Nothing)
      Catch ex As Exception
        'Ignore Error
      End Try
      Try
        Process.Start(HelpUrl)
      Catch ex As Exception
        'Clear down
      End Try
    End If
  End Sub



End Class
