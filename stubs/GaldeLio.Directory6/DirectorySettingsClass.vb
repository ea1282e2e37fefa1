' Stand-in for GaldeLio.Directory6's DirectorySettingsClass: the directory's MFA settings (off, as the
' stand-in directory has no MFA).
Imports GaldeLio.Common6

Partial Public Class DirectorySettingsClass
  Public Property IsMFAEnabled As Boolean
  Public Property IsMFAEnabledLocalAuth As Boolean
End Class
