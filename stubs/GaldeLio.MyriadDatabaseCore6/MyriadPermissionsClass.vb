' Stand-in for GaldeLio.MyriadDatabaseCore6's MyriadPermissionsClass: a user's permissions. The
' stand-in directory has no security groups, so a user's permissions grant nothing.

Partial Public Class MyriadPermissionsClass
  Partial Public Class MediaItemsPermissions
    Public Property PersonalMediaRangeStartId As Integer
  End Class
  Partial Public Class GeneralPermissions
    Public Property CanEditApplicationSettings As Boolean
    Public Property CanSyncRead As Boolean
  End Class
  Public Property MediaItems As New MediaItemsPermissions
  Public Property General As New GeneralPermissions
End Class
