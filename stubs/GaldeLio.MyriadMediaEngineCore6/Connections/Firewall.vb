' Stand-in for GaldeLio.MyriadMediaEngineCore6's Windows firewall set-up (the Windows firewall
' can't be changed from here): it reports that no exception was created.
Namespace Connections

  Partial Public Class Firewall

    Public Shared Function SetupFirewallOptions(url As String, ports As List(Of Integer), silentMode As Boolean) As Boolean
      GaldeLio.Common6.DebugCode.ReportError($"Creating firewall exceptions for {url} (ports {String.Join(", ", ports)})",
                                             New PlatformNotSupportedException("The firewall stand-in can't create firewall exceptions."), silentMode)
      Return False
    End Function

  End Class

End Namespace
