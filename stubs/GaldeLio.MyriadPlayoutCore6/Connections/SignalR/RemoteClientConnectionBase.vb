' Stand-in for GaldeLio.MyriadPlayoutCore6's remote client connection base (the playout program and its
' SignalR hub can't be had).
Namespace Connections.SignalR
  Partial Public MustInherit Class RemoteClientConnectionBase

    Partial Public Class StateChangeEventArgs
      Inherits EventArgs
      Public Sub New(state As ConnectionStateEnum)
        ConnectionState = state
      End Sub
      Public ReadOnly Property ConnectionState As ConnectionStateEnum
    End Class

    Partial Public Class ConnectionStateExceptionEventArgs
      Inherits EventArgs
      Public Sub New(ex As Exception)
        Exception = ex
      End Sub
      Public ReadOnly Property Exception As Exception
    End Class

  End Class
End Namespace
