' Stand-in for GaldeLio.MyriadCore6's Myriad user and station enabler information (Myriad playout core),
' as a remote connection returns them.
Namespace Connections

Partial Public Class MyriadUser
  Public Class PermissionSet
    Public Class GeneralPermissions
      Public Property CanSyncRead As Boolean
    End Class
    Public Property General As New GeneralPermissions
  End Class
  Public Property MyriadPermissions As PermissionSet
End Class

Partial Public Class StationEnablerCodeInfo
  Public Property IsMyriadCloudSubscription As Boolean
End Class

End Namespace
