' Stand-in for GaldeLio.MyriadRemote6.Core's shared names and settings.
Public Class MyriadRemoteShared
  ''' <summary>The friendly (and subject) name of the server's X509 certificate.</summary>
  Public Const RESX509Identity6 As String = "MyriadRemoteEditServer6"
  ''' <summary>The configuration tool (ports, certificate) beside the server's exe.</summary>
  Public Const RESConfigAppName As String = "MyriadRESConfig6.exe"

  Public Shared Property DebugMode As DebugMode
  Public Shared Sub SetDebugMode(mode As DebugMode)
    DebugMode = mode
  End Sub
End Class
