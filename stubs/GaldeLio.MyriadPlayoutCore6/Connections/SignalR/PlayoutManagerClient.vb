' Stand-in for GaldeLio.MyriadPlayoutCore6's SignalR client of the playout program (the playout program
' can't be had): connecting reports Connecting, then Disconnected with the reason, and returns False;
' there is never a hub proxy to call.
Imports GaldeLio.MyriadCore6.Connections
Imports GaldeLio.MyriadDatabaseCore6
Imports Microsoft.AspNet.SignalR.Client

Namespace Connections.SignalR
  Partial Public Class PlayoutManagerClient
    Inherits RemoteClientConnectionBase

    Public Event ConnectionStateChanged(sender As PlayoutManagerClient, e As StateChangeEventArgs)
    Public Event ConnectionStateException(sender As PlayoutManagerClient, e As ConnectionStateExceptionEventArgs)

    Public Sub New(clientType As ClientApplicationTypeEnum, softwareType As LocationInfo.SoftwareTypeEnum)
      Me.SoftwareType = softwareType
    End Sub

    Public ReadOnly Property SoftwareType As LocationInfo.SoftwareTypeEnum
    Public ReadOnly Property HubProxy As IHubProxy
    Public ReadOnly Property ConnectionState As ConnectionStateEnum = ConnectionStateEnum.Disconnected

    Private Sub SetState(state As ConnectionStateEnum)
      _ConnectionState = state
      RaiseEvent ConnectionStateChanged(Me, New StateChangeEventArgs(state))
    End Sub

    Public Function ConnectAsync(address As String, silentMode As Boolean) As Task(Of Boolean)
      SetState(ConnectionStateEnum.Connecting)
      RaiseEvent ConnectionStateException(Me, New ConnectionStateExceptionEventArgs(New InvalidOperationException($"No playout program connection is available for {address}")))
      SetState(ConnectionStateEnum.Disconnected)
      Return Task.FromResult(False)
    End Function

    Public Function DisconnectAsync() As Task
      If ConnectionState <> ConnectionStateEnum.Disconnected Then SetState(ConnectionStateEnum.Disconnected)
      Return Task.CompletedTask
    End Function

  End Class
End Namespace
