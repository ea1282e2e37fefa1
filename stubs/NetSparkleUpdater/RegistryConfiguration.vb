' Stand-in for NetSparkleUpdater's configurations (not served here): where the updater keeps its state.

Namespace Configurations
  Partial Public Class RegistryConfiguration
    Inherits Configuration
    Public Sub New(accessor As Interfaces.IAssemblyAccessor)
      MyBase.New(accessor)
    End Sub
    Public Overridable Function BuildRegistryPath() As String
      Return $"Software\{ApplicationName}\AutoUpdate"
    End Function
  End Class
End Namespace
