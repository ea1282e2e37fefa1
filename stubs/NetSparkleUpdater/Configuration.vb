' Stand-in for NetSparkleUpdater's configurations (not served here): where the updater keeps its state.

Namespace Configurations
  Partial Public MustInherit Class Configuration
    Protected Sub New(accessor As Interfaces.IAssemblyAccessor)
      Me.AssemblyAccessor = accessor
    End Sub
    Public ReadOnly Property AssemblyAccessor As Interfaces.IAssemblyAccessor
    Public Property ApplicationName As String
  End Class
End Namespace
