' Stand-in for the playout tools' NetSparkleHelper: the members the programs call.
Imports System.IO
Imports GaldeLio.Common6
Imports GaldeLio.Common6.Updates
Imports Newtonsoft.Json

Namespace Tools

  Partial Public Class NetSparkleHelper

    Public Enum CheckTrackResultEnum
      NotFound
      Alpha
      Beta
      Release
      Invalid = NotFound
    End Enum

    ''' <summary>Which track of the appcast lists the version; the stand-in appcast can't be fetched.</summary>
    Public Shared Function CheckForCurrentVersionTrackInAppCast(version As Version, updater As NetSparkleUpdater.SparkleUpdater) As Task(Of CheckTrackResultEnum)
      Return Task.FromResult(CheckTrackResultEnum.NotFound)
    End Function

  End Class

End Namespace
