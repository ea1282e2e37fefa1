' Stand-in for GaldeLio.MyriadDatabaseCore6's database open parameters (the GaldeLio library can't be had).
Partial Public Class OpenDatabaseParams
  Public Sub New(checkVersion As Boolean, silentMode As Boolean)
    Me.CheckVersion = checkVersion
    Me.SilentMode = silentMode
  End Sub
  Public Property CheckVersion As Boolean
  Public Property SilentMode As Boolean
End Class
