' Stand-in for NetSparkleUpdater's SecurityMode (not served here).
Namespace Enums
  Public Enum SecurityMode
    UseIfPossible
    Strict
    Unsafe
  End Enum
End Namespace
