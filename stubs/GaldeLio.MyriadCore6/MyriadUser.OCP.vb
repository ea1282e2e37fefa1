' Stand-in for GaldeLio.MyriadCore6's Myriad user (Myriad playout core),
' as a remote connection returns it.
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

End Namespace
