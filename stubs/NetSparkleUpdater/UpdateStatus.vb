' Stand-in for NetSparkleUpdater's UpdateStatus (not served here).
Namespace Enums
  Public Enum UpdateStatus
    UpdateAvailable
    UpdateNotAvailable
    UserSkipped
    CouldNotDetermine
  End Enum
End Namespace
