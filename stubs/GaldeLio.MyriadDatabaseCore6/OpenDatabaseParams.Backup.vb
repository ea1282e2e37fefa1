' Stand-in for GaldeLio.MyriadDatabaseCore6: how a database is opened.
Partial Public Class OpenDatabaseParams
  Public Property ShowErrors As Boolean
  Public Property Silent As Boolean

  Public Sub New(showErrors As Boolean, silent As Boolean)
    Me.ShowErrors = showErrors
    Me.Silent = silent
  End Sub
End Class
