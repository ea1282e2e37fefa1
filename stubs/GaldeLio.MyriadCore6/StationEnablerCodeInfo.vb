' Stand-in for GaldeLio.MyriadCore6's station enabler information (Myriad playout core), as a
' remote connection returns it.
Namespace Connections

Partial Public Class StationEnablerCodeInfo
  Public Property IsMyriadCloudSubscription As Boolean
End Class

End Namespace
