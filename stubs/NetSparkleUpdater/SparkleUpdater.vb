' Stand-in for NetSparkleUpdater's SparkleUpdater (not served here): there is no update server, so every
' check reports CouldNotDetermine and no update UI is ever shown.
Imports System.ComponentModel
Imports NetSparkleUpdater.Configurations
Imports NetSparkleUpdater.Enums
Imports NetSparkleUpdater.SignatureVerifiers

Partial Public Class SparkleUpdater
  Implements IDisposable

  Public Event PreparingToExit(sender As Object, e As CancelEventArgs)
  Public Event PreparingToExitAsync(sender As Object, e As CancelEventArgs)
  Public Event CloseApplicationAsync()

  Public Sub New(appCastUrl As String, signatureVerifier As DSAChecker)
    Me.AppCastUrl = appCastUrl
  End Sub

  Public Property AppCastUrl As String
  Public Property Configuration As Configuration
  Public Property UIFactory As Object
  Public Property ShowsUIOnMainThread As Boolean
  Public Property SecurityProtocolType As Net.SecurityProtocolType

  Public Function CheckForUpdatesQuietly(ignoreSkippedVersions As Boolean) As Task(Of UpdateInfo)
    Return CheckAsync()
  End Function

  Public Function CheckForUpdatesAtUserRequest(ignoreSkippedVersions As Boolean) As Task(Of UpdateInfo)
    Return CheckAsync()
  End Function

  Private Function CheckAsync() As Task(Of UpdateInfo)
    Trace.WriteLine($"Update check of {AppCastUrl}: no update server available")
    Return Task.FromResult(New UpdateInfo With {.Status = UpdateStatus.CouldNotDetermine})
  End Function

  Public Sub ShowUpdateNeededUI(isUpdateAlreadyDownloaded As Boolean)
  End Sub

  ''' <summary>Would check at each interval; with no update server there is nothing to check.</summary>
  Public Sub StartLoop(doInitialCheck As Boolean, forceInitialCheck As Boolean, checkFrequency As TimeSpan)
    If doInitialCheck Then CheckAsync()
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
  End Sub

End Class
