' Stand-in for GaldeLio.Directory6's DirectoryDatabase (the directory / sign-in server can't be had): a
' local directory held in memory that signs in the current OS user; MFA is off, there are no OTP keys,
' and events (application loaded, sign-in, sign-out) are kept in its history.
Imports GaldeLio.Common6

Partial Public Class DirectorySettingsClass
  Public Property IsMFAEnabled As Boolean
  Public Property IsMFAEnabledLocalAuth As Boolean
End Class
