' Stand-in for GaldeLio.MyriadCore6's connection helpers (the GaldeLio library can't be had).
Namespace Connections
  Partial Public Class SharedFn
    ''' <summary>The base address of a Remote Edit Server's web control on host:port.</summary>
    Public Shared Function GetRemoteEditServerv6ServiceAddress(host As String, port As Integer, secure As Boolean) As String
      Return $"{If(secure, "https", "http")}://{host}:{port}"
    End Function
  End Class
End Namespace
