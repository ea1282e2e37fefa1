' Stand-in for NetSparkleUpdater's SparkleUpdater (the update server can't be had): it reports
' that no update is available.
Partial Public Class SparkleUpdater
  Implements IDisposable

  Public Function CheckForUpdatesAtUserRequest(ignoreSkippedVersions As Boolean) As Task(Of UpdateInfo)
    Return Task.FromResult(New UpdateInfo)
  End Function

  Public Sub Dispose() Implements IDisposable.Dispose
  End Sub

End Class

Partial Public Class UpdateInfo
  Public ReadOnly Property Status As String = "UpdateNotAvailable"
End Class
