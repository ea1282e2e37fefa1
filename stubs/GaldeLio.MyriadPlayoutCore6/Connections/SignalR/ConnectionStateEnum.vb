' Stand-in for GaldeLio.MyriadPlayoutCore6's connection states (the GaldeLio library can't be had).
Namespace Connections.SignalR
  Public Enum ConnectionStateEnum
    Connecting
    Connected
    Reconnecting
    Disconnected
  End Enum
End Namespace
