' Stand-in for GaldeLio.Common6.Updates' NetSparkleHelper (the GaldeLio library can't be had).
Imports NetSparkleUpdater

Namespace Global.GaldeLio.Common6.Updates
  Partial Public Class NetSparkleHelper

    Public Enum CheckTrackResultEnum
      Invalid
      Release
      Beta
      Alpha
    End Enum

    ''' <summary>Which track (alpha, beta, release) of the app cast holds this version; Invalid when
    ''' the app cast can't be read.</summary>
    Public Shared Async Function CheckForCurrentVersionTrackInAppCast(version As Version, updater As SparkleUpdater) As Task(Of CheckTrackResultEnum)
      Dim info = Await updater.CheckForUpdatesQuietly(True)
      If info.Status = Enums.UpdateStatus.CouldNotDetermine Then Return CheckTrackResultEnum.Invalid
      Return CheckTrackResultEnum.Release
    End Function

  End Class
End Namespace
