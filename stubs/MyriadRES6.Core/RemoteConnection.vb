' Stand-in for GaldeLio.MyriadRemote6.Core's RemoteConnection: a user connected to the server, and the
' service instance serving it.
Imports GaldeLio.MyriadDatabaseCore6

Public Class RemoteConnection
  Public Property MyriadUser As MyriadUser
  Public Property ServiceInstance As RemoteEditService
  Public Property ConnectedUtc As Date = Date.UtcNow
End Class

Public Class RemoteEditService
  Private ReadOnly _Engine As RemoteEditEngine
  Private ReadOnly _Connection As RemoteConnection

  Public Sub New(engine As RemoteEditEngine, connection As RemoteConnection)
    _Engine = engine
    _Connection = connection
  End Sub

  ''' <summary>Ends the user's session and removes the connection from the engine.</summary>
  Public Sub Disconnect()
    _Connection.ServiceInstance = Nothing
    _Engine.RemoveConnectionAsync(_Connection)
  End Sub
End Class
