' Stand-in for NetSparkleUpdater's UpdateInfo (not served here): the status of an update check.
Imports NetSparkleUpdater.Enums

Partial Public Class UpdateInfo
  Public Property Status As UpdateStatus
End Class
