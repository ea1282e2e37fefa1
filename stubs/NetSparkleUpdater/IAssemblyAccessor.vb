' Stand-in for NetSparkleUpdater's IAssemblyAccessor (not served here).
Namespace Interfaces
  Public Interface IAssemblyAccessor
    ReadOnly Property AssemblyVersion As String
  End Interface
End Namespace
