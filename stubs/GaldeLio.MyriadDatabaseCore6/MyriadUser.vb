' Stand-in for GaldeLio.MyriadDatabaseCore6's MyriadUser: a directory contact with its preferences and
' permissions. The stand-in directory has no security groups, so a user's permissions grant nothing.

Partial Public Class MyriadUser
  Inherits Directory6.Contact

  Public Property Preferences As Preferences
  Public Property MyriadPermissions As MyriadPermissionsClass

  Public Sub FillMyriadPermissions()
    MyriadPermissions = New MyriadPermissionsClass
  End Sub
End Class
