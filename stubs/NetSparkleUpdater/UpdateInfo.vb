' Stand-in for NetSparkleUpdater's UpdateInfo (not served here): the status of an update check.
Imports System.ComponentModel
Imports NetSparkleUpdater.Configurations
Imports NetSparkleUpdater.Enums
Imports NetSparkleUpdater.SignatureVerifiers

Partial Public Class UpdateInfo
  Public Property Status As UpdateStatus
End Class
