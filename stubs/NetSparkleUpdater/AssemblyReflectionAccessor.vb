' Stand-in for NetSparkleUpdater's AssemblyReflectionAccessor (not served here): the version of an assembly.
Namespace AssemblyAccessors
  Partial Public Class AssemblyReflectionAccessor
    Implements Interfaces.IAssemblyAccessor
    Private ReadOnly _Assembly As Reflection.Assembly
    ''' <summary>The assembly at the path, or the entry assembly when the path is Nothing.</summary>
    Public Sub New(assemblyPath As String)
      _Assembly = If(assemblyPath Is Nothing, Reflection.Assembly.GetEntryAssembly(), Reflection.Assembly.LoadFrom(assemblyPath))
    End Sub
    Public ReadOnly Property AssemblyVersion As String Implements Interfaces.IAssemblyAccessor.AssemblyVersion
      Get
        Return _Assembly?.GetName().Version?.ToString()
      End Get
    End Property
  End Class
End Namespace
