' Stand-in for NetSparkleUpdater's SparkleUpdater (not served here): there is no update server, so every
' check reports CouldNotDetermine and no update UI is ever shown.
Imports System.ComponentModel
Imports NetSparkleUpdater.Configurations
Imports NetSparkleUpdater.Enums
Imports NetSparkleUpdater.SignatureVerifiers

Partial Public Class UpdateInfo
  Public Property Status As UpdateStatus
End Class
