' Stand-in for the database library's open parameters.
Partial Public Class OpenDatabaseParams

  Public Property CheckVersion As Boolean
  Public Property Silent As Boolean

  Public Sub New(checkVersion As Boolean, silent As Boolean)
    Me.CheckVersion = checkVersion
    Me.Silent = silent
  End Sub

End Class
